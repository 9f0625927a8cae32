' Edits the file name and directory name definitions of a copy profile.
Namespace CopySettings.FileNames
Public Interface IFileNamesPresenter
    Inherits Application.IPresenter
    ''' <summary>
    ''' These two lists hold every definition, and the six typed properties below each pick one of
    ''' them for parts, assemblies or drawings.
    ''' </summary>
    ReadOnly Property FileNameDefinitions() As IEnumerable(Of IFileNameDefinitionPresenter)
    ReadOnly Property DirectoryNameDefinitions() As IEnumerable(Of IDirectoryNameDefinitionPresenter)
    Property PartFileNameDefinition() As IFileNameDefinitionPresenter
    Property AssemblyFileNameDefinition() As IFileNameDefinitionPresenter
    Property DrawingFileNameDefinition() As IFileNameDefinitionPresenter
    Property PartDirectoryNameDefinition() As IDirectoryNameDefinitionPresenter
    Property AssemblyDirectoryNameDefinition() As IDirectoryNameDefinitionPresenter
    Property DrawingDirectoryNameDefinition() As IDirectoryNameDefinitionPresenter
    ''' <summary>
    ''' This deletes whatever is selected in the view, while the four commands below add or delete
    ''' definitions of one kind.
    ''' </summary>
    ReadOnly Property DeleteSelectedItemCommand() As Application.ICommandPresenter
    ReadOnly Property AddFileNameDefinitionCommand() As Application.ICommandPresenter
    ReadOnly Property DeleteFileNameDefinitionCommand() As Application.ICommandPresenter
    ReadOnly Property AddDirectoryNameDefinitionCommand() As Application.ICommandPresenter
    ReadOnly Property DeleteDirectoryNameDefinitionCommand() As Application.ICommandPresenter
End Interface
End Namespace
