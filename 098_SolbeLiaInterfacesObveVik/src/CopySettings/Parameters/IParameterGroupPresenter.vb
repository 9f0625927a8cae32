' A named group of parameter presenters.
Namespace CopySettings.Parameters
Public Interface IParameterGroupPresenter
    Inherits Application.IPresenter
    Property Name() As String
    ReadOnly Property Parameters() As IEnumerable(Of IParameterPresenter)
End Interface
End Namespace
