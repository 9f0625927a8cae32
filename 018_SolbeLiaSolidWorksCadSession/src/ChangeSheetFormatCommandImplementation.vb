' Replaces the sheet format of the current drawing sheet. The sheet keeps its name, paper size,
' scale and projection, all read from its existing properties. The format path is resolved from
' the command's source, given a default extension when needed, and checked on disk before
' SetupSheet3 is called. A failed setup surfaces as the nested exception type.
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Threading
Imports SolidWorksAlias = SolidWorks.Interop.sldworks

Namespace SolbeLia.SolidWorks.CadSession
Public Class ChangeSheetFormatCommandImplementation

    Inherits ModelingCommandImplementation(Of ChangeSheetFormatCommand)

    Friend Sub New(info As ChangeSheetFormatCommand, context As DocumentContext)
        MyBase.New(info, context)
    End Sub

    Public Overrides Sub Execute(token As CancellationToken)
        Dim drawing As DrawingDoc = TryCast(GetActiveModel(), DrawingDoc)

        If drawing Is Nothing Then
            Throw New NoActiveDocumentException()
        End If

        Dim oldSheet As SolidWorksAlias.Sheet = CType(drawing.GetCurrentSheet(), SolidWorksAlias.Sheet)
        ' The property array is read once. Its entries at index 0 and indices 2 through 6 are
        ' reused below, so only the format file changes.
        Dim oldProp As Double() = CType(oldSheet.GetProperties2(), Double())

        Dim newFormat As String = Command.SourceInfo.GetAbsolutePathFor(Command.SheetFormat)

        ' EndsWith is case-sensitive here. "A3" becomes "A3.slddrt" and "A3.drt" is left as is,
        ' but "A3.DRT" also gets ".slddrt" appended.
        If Not (newFormat.EndsWith(".slddrt") Or newFormat.EndsWith(".drt")) Then
            newFormat = newFormat + ".slddrt"
        End If

        If Not IO.File.Exists(newFormat) Then
            Throw New IO.FileNotFoundException(String.Format("Sheet format was not found: {0}", newFormat), newFormat)
        End If

        Dim paperSize As swDwgPaperSizes_e = oldProp(0)
        Dim templateIn As swDwgTemplates_e = swDwgTemplates_e.swDwgTemplateCustom
        Dim scaleRatio1 As Double = oldProp(2)
        Dim scaleRatio2 As Double = oldProp(3)
        ' Any nonzero value in this entry counts as first-angle projection.
        Dim firstAngle As Boolean = oldProp(4) <> 0
        Dim firstRow As Double = oldProp(5)
        Dim firstCol As Double = oldProp(6)

        Try
            Dim success As Boolean = drawing.SetupSheet3(oldSheet.GetName(), paperSize, templateIn, scaleRatio1, scaleRatio2, firstAngle, newFormat, firstRow, firstCol)
            If (Not success) Then
                Throw New InvalidOperationException("Changing sheet format failed.")
            End If
        Catch ex As InvalidOperationException
            Throw New ChangeSheetFormatFailedException("Unable to modify current sheet to the requested format.")
        End Try
    End Sub

    <Serializable>
    Public Class ChangeSheetFormatFailedException
        Inherits ModelingException

        Public Sub New(message As String)

            MyBase.New(message)
        End Sub

        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)

            MyBase.New(info, context)
        End Sub

        Public Overrides Sub GetObjectData(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)

            MyBase.GetObjectData(info, context)
        End Sub

    End Class
End Class
End Namespace
