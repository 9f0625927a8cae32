' Wraps one document in a copy job. It holds the original and copied CAD documents, the original
' name and folder, the new name and folder, and flags for checked, library component and copy
' under the original name. Errors come as HasErrors plus a list of messages.
Namespace CopyMode
Public Interface IDocumentPresenter
    Inherits Application.IPresenter
    ReadOnly Property OriginalDocument() As Cad.IDocument
    ReadOnly Property CopiedDocument() As Cad.IDocument
    ReadOnly Property Document() As Cad.IDocument
    ReadOnly Property OriginalFileName() As String
    ReadOnly Property OriginalDirectoryName() As String
    ''' <summary>
    ''' This is the default indexer, so callers write presenter(path), and CommitParameters is a
    ''' separate call.
    ''' </summary>
    Default Property Parameter(parameterPath As String) As Object
    Sub CommitParameters()
    ReadOnly Property HasErrors() As Boolean
    ReadOnly Property [Errors]() As IEnumerable(Of String)
    Property NewDirectoryName() As String
    Property NewFileName() As String
    Property IsChecked() As Boolean
    Property IsLibraryComponent() As Boolean
    Property CopyWithOriginalFileName() As Boolean
    ''' <summary>
    ''' Use the collection's Contains(presenter, type) to avoid adding the same link twice.
    ''' </summary>
    ReadOnly Property ReferencedDocuments() As DocumentReferencePresenterCollection
End Interface
End Namespace
