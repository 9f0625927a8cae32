' Kinds of element that can make up a file or directory name definition.
Namespace CopySettings.FileNames
Public Enum DefinitionElementType
    OriginalValue
    ParentValue
    Parameter
    [String]
    Separator
    DirectorySeparator
End Enum
End Namespace
