' One link from a document to another document presenter, tagged with a DocumentReferenceType and
' the referenced path as text.
Namespace CopyMode
Public Interface IDocumentReferencePresenter
    Inherits Application.IPresenter
    ReadOnly Property ReferencedDocument() As IDocumentPresenter
    ReadOnly Property ReferenceType() As DocumentReferenceType
    ReadOnly Property ReferencedDocumentPath() As String
End Interface
End Namespace
