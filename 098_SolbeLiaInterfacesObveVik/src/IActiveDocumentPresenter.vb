''' <summary>
''' Describes the open document: file name, path, document and context kinds, context name, and a
''' read-only tree of feature presenters.
''' </summary>
Public Interface IActiveDocumentPresenter
    Inherits SolbeLia.Interfaces.Application.IPresenter

    ReadOnly Property FileName As String

    ReadOnly Property FullPath As String

    ReadOnly Property DocumentType As SolbeLia.Interfaces.Cad.DocumentType

    ReadOnly Property ContextType As SolbeLia.Interfaces.Cad.DocumentContextType

    ReadOnly Property ContextName As String

    ReadOnly Property Features As ReadOnlyFeaturePresenterCollection

End Interface
