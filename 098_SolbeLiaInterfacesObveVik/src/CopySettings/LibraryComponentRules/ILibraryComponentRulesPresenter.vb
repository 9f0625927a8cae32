' Holds the library component rules with a selected rule, add and delete-selected commands, and
' the CopyLibraryComponents switch.
Namespace CopySettings.LibraryComponentRules
Public Interface ILibraryComponentRulesPresenter
    Inherits Application.IPresenter
    Property CopyLibraryComponents() As Boolean
    ''' <summary>
    ''' Typed by the base rule interface, so folder and parameter rules share one list.
    ''' </summary>
    ReadOnly Property Rules() As IEnumerable(Of ILibraryComponentRulePresenter)
    Property SelectedRule() As ILibraryComponentRulePresenter
    ReadOnly Property DeleteSelectedRuleCommand() As Application.ICommandPresenter
    ReadOnly Property AddRuleCommand() As Application.ICommandPresenter
End Interface
End Namespace
