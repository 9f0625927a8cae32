Namespace CopySettings.FileNames
''' <summary>
''' A definition that builds a directory name.
''' </summary>
Public Interface IDirectoryNameDefinitionPresenter
    Inherits IDefinitionPresenter
End Interface
End Namespace
