' Edits parameters arranged in groups, with commands to add a group, add a parameter or delete the
' selected item.
Namespace CopySettings.Parameters
Public Interface IParametersPresenter
    Inherits Application.IPresenter
    ReadOnly Property AddGroupCommand() As Application.ICommandPresenter
    ReadOnly Property AddParameterCommand() As Application.ICommandPresenter
    ReadOnly Property DeleteSelectedItemCommand() As Application.ICommandPresenter
    ReadOnly Property ParameterGroups() As IEnumerable(Of IParameterGroupPresenter)
    ''' <summary>
    ''' Lists the parameters outside their groups for pickers elsewhere.
    ''' </summary>
    ReadOnly Property AllParameters() As IEnumerable(Of IParameterPresenter)
    ''' <summary>
    ''' Typed only as IPresenter, so it can hold either a group presenter or a parameter presenter.
    ''' </summary>
    Property SelectedItem() As Application.IPresenter
End Interface
End Namespace
