''' <summary>
''' Wraps one task for display, and ExecuteCommand runs that task.
''' </summary>
Public Interface ITaskPresenter
	Inherits IPresenter

	''' <summary>
	''' Gets the name.
	''' </summary>
	ReadOnly Property Name As String

	''' <summary>
	''' Gets the presenter used to execute task.
	''' </summary>
	ReadOnly Property ExecuteCommand As ICommandPresenter

End Interface
