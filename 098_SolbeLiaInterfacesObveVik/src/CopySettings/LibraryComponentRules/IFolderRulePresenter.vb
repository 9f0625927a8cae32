' A library component rule holding a folder path in Value, with a command to browse for it.
Namespace CopySettings.LibraryComponentRules
Public Interface IFolderRulePresenter
    Inherits ILibraryComponentRulePresenter
    Property Value() As String
    ReadOnly Property BrowseForFolderCommand() As Application.ICommandPresenter
End Interface
End Namespace
