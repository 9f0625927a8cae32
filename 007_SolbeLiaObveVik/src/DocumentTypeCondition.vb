' Sets the enclosing condition from a document's type. The result is true when the BOM row's
' referenced document has the type fixed by the subclass constructor and its referenced
' configuration has no Feature. IsPart, IsDrawing and IsAssembly only choose that type.
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.Api
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik
Public MustInherit Class DocumentTypeCondition
    Inherits ActivityBase

    Private _documentType As DocumentType
    Protected Sub New(documentType As DocumentType)
        _documentType = documentType
    End Sub

    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
        MyBase.Execute(context)
        Dim localResources = New ResourceStacks(context)
        Dim condition = localResources.Condition.Peek()
        Dim bomRow = localResources.BomRow.Peek()
        ' Without a BOM row on the stack, every selection is tested and ORed into the condition's
        ' current value. One matching selection is therefore enough, and a value already True
        ' stays True.
        If bomRow Is Nothing Then
            Dim obveVik = localResources.ObveVik.Peek()
            If obveVik IsNot Nothing AndAlso obveVik.SelectionCount > 0 Then
                For Each selection In obveVik.Selections
                    condition.Value = condition.Value Or (selection.BomRow.ReferencedDocument.Document.Type = _documentType And selection.BomRow.ReferencedConfiguration.Feature Is Nothing)
                Next
            End If

        Else
            ' With a BOM row on the stack, only that row counts, and its result replaces the value
            ' instead of being combined with it.
            condition.Value = (bomRow.ReferencedDocument.Document.Type = _documentType And bomRow.ReferencedConfiguration.Feature Is Nothing)
        End If

        MyBase.OnCompleted(context, Nothing)
    End Sub

End Class

Public Class IsPart
    Inherits DocumentTypeCondition

    Public Sub New()
        MyBase.New(DocumentType.Part)
    End Sub

End Class

Public Class IsDrawing
    Inherits DocumentTypeCondition

    Public Sub New()
        MyBase.New(DocumentType.Drawing)
    End Sub

End Class

Public Class IsAssembly
    Inherits DocumentTypeCondition

    Public Sub New()
        MyBase.New(DocumentType.Assembly)
    End Sub

End Class
End Namespace
