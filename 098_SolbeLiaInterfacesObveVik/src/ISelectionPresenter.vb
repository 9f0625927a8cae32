''' <summary>
''' Describes one selected item by title, referenced document and configuration names, and context
''' name.
''' </summary>
Public Interface ISelectionPresenter
    Inherits SolbeLia.Interfaces.Application.IPresenter

    ReadOnly Property Title As String

    ReadOnly Property ReferencedDocumentName As String

    ReadOnly Property ReferencedConfigurationName As String

    ReadOnly Property ContextName As String

End Interface
