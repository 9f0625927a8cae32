' Hands out documents by name within one context and declares open, commit and close steps for a
' document, each returning a Boolean.
Namespace Cad
Public Interface IDocumentDataAdapter

    Property SelectionProvider() As ISelectionProvider

    Function GetDocument(ByVal documentName As String) As IDocument

    ReadOnly Property ContextName() As String

    Function OpenConnection(ByVal document As IDocumentInfo) As Boolean

    Function CommitChanges(ByVal document As IDocumentInfo) As Boolean

    Function CloseConnection(ByVal document As IDocumentInfo) As Boolean

End Interface
End Namespace
