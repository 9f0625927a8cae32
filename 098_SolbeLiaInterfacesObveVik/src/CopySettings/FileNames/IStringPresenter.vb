' A fixed-text element of a name definition, with its text in Value.
Namespace CopySettings.FileNames
Public Interface IStringPresenter
    Inherits IDefinitionElementPresenter
    Property Value() As String
End Interface
End Namespace
