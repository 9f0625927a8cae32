Namespace CopySettings.FileNames
''' <summary>
''' A definition that builds a file name.
''' </summary>
Public Interface IFileNameDefinitionPresenter
    Inherits IDefinitionPresenter
End Interface
End Namespace
