Namespace CopySettings.FileNames
''' <summary>
''' One element of a file or directory name definition: a parameter, a string or a separator.
''' </summary>
Public Interface IDefinitionElementPresenter
    Inherits Application.IPresenter
End Interface
End Namespace
