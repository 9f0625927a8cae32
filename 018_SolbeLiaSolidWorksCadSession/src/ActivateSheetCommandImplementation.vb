' Activates a named sheet in the active drawing. The requested name is matched against the
' drawing's sheet names without regard to case, and the drawing's own spelling is then passed to
' the activation call. The exception type declared alongside carries the selection name, so
' callers can report which sheet failed.
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Linq
Imports System.Threading

Namespace SolbeLia.SolidWorks.CadSession

Public Class ActivateSheetCommandImplementation
    Inherits ModelingCommandImplementation(Of ActivateSheetCommand)

    Friend Sub New(info As ActivateSheetCommand, context As DocumentContext)

        MyBase.New(info, context)
    End Sub

    Public Overrides Sub Execute(token As CancellationToken)

        Dim drwDoc As ModelDoc2 = GetActiveModel()

        If drwDoc Is Nothing Then
            Throw New NoActiveDocumentException()
        End If

        Dim sheetName As String = Command.EffectiveSelectionName

        ' The type check comes before the cast to DrawingDoc, so a part or assembly is reported as
        ' the wrong document type instead of failing on the cast.
        If drwDoc.GetType() <> swDocumentTypes_e.swDocDRAWING Then
            Throw New InvalidDocumentTypeException("ActivateSheet command can be executed only in drawing document.")
        End If

        Dim drawing = DirectCast(drwDoc, DrawingDoc)
        Dim sheetNames As IEnumerable(Of String) = CType(drawing.GetSheetNames(), Array).Cast(Of String)()

        If (sheetNames Is Nothing) Then
            Throw New ActivatingSheetFailedException("Drawing has no sheets.", Command.EffectiveSelectionName)
        End If

        Dim toActivate = Command.SheetName.ToLower()

        ' Both sides are lowered, so a request for "sheet1" finds "Sheet1" and actualName keeps
        ' "Sheet1" as the drawing spells it. If two names differ only in case, the first one
        ' listed wins.
        Dim actualName = sheetNames.FirstOrDefault(Function(n) n.ToLower() = toActivate)
        If (actualName Is Nothing) Then
            Throw New ActivatingSheetFailedException("Sheet not found: " + Command.EffectiveSelectionName, Command.EffectiveSelectionName)
        End If

        If Not drawing.ActivateSheet(actualName) Then
            Throw New ActivatingSheetFailedException("Activating sheet failed.", Command.EffectiveSelectionName)
        End If

    End Sub
End Class

<Serializable>
Public Class ActivatingSheetFailedException
    Inherits ModelingException

    Private _sheetName As String
    Public Sub New(message As String, sheetName As String)
        MyBase.New(message)
        _sheetName = sheetName
    End Sub

    Public ReadOnly Property SheetName As String

        Get
            Return _sheetName
        End Get
    End Property

    Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)

        MyBase.New(info, context)
    End Sub
End Class
End Namespace
