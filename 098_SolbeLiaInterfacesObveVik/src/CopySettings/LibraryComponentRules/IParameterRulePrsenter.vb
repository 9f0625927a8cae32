' A library component rule that pairs a chosen parameter with a text Value, plus a
' case-sensitivity flag.
Imports SolbeLia.Interfaces.ObveVik.CopySettings.Parameters

Namespace CopySettings.LibraryComponentRules
Public Interface IParameterRulePrsenter
    Inherits ILibraryComponentRulePresenter
    Property SelectedParameter() As IParameterPresenter
    ReadOnly Property AvailableParameters() As IEnumerable(Of IParameterPresenter)
    Property Value() As String
    Property IsCaseSensitive() As Boolean
End Interface
End Namespace
