' Prints the stored active sheet of a drawing with the printer definition referenced by
' DefinitionRef, after the base configuration check. Empty sheets and sheets of another size are
' skipped when the definition asks for it. StopOnFailure returns False for this step.
Imports SolbeLia.Interfaces.Cad
Imports System.Threading
Imports System.Xml.Serialization

Namespace SolbeLia.ObveVik

    Public Class PrintDocumentBatchProcessStep
        Inherits ExportDocumentBatchProcessStepBase

        Public Sub New()
        End Sub

        <XmlAttribute>
        Public Property PrinterInfo As String

        <XmlAttribute>
        Public Property PrinterName As String

        <XmlAttribute>
        Public Property SheetSize As String

        Public Overrides Function ToString() As String
            Return "Print document"
        End Function

        Public Overloads ReadOnly Property Definition(context As BatchProcessExecutionContext) As PrinterOutputSection
            Get
                ' CType throws InvalidCastException when the referenced section is not a printer
                ' section.
                Return CType(MyBase.Definition(context), PrinterOutputSection)
            End Get
        End Property

        Public Overrides ReadOnly Property StopOnFailure As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides Sub DoExecute(context As BatchProcessExecutionContext, token As Threading.CancellationToken)
            MyBase.DoExecute(context, token)
            Dim doc As IDocument = Me.Document(context)
            If doc Is Nothing Then
                Return
            End If
            Dim activeSheetName As String = context.GetObject(Of String)("ActiveSheetName")
            ' Matches the sheet by the name saved by the store-active-sheet step.
            Dim sheet As IDrawingSheet = doc.Features.Values.Where(Function(f) f.Type = FeatureType.DrawingSheet).Cast(Of IDrawingSheet).Where(Function(s) s.Name = activeSheetName).FirstOrDefault()
            If sheet Is Nothing Then
                Throw New InvalidOperationException($"The drawing {doc.FileName} does not have drawing sheet {activeSheetName}")
            End If
            Dim oDef As PrinterOutputSection = Me.Definition(context)
            If oDef.ExcludeEmptySheets AndAlso sheet.IsEmpty Then
                Throw New TaskSkippedException($"Sheet {activeSheetName} is empty.")
            End If
            ' An unset SheetSize accepts any sheet; when a size is set and differs from the
            ' sheet's size, the step is skipped.
            If oDef.SheetSize IsNot Nothing Then
                If sheet.SheetSize <> oDef.SheetSize.Value Then
                    Throw New TaskSkippedException($"Sheet {activeSheetName} size is {sheet.SheetSize}, expected={oDef.SheetSize.Value}")
                End If
            End If
            ' Page setup is applied before printing so the printed page uses the definition's page
            ' settings, scale-to-fit option and colour.
            doc.SetPageSetup(oDef.PageSettings, oDef.ScaleToFit, oDef.DrawingColor)
            doc.PrintCurrentPage(oDef.PrinterSettings)
        End Sub

    End Class

End Namespace
