''' <summary>
''' ActivateModeCommand is a plain WPF ICommand, not an ICommandPresenter, so it carries no
''' header or icon.
''' </summary>
Public Interface IAvailableModePresenter
	Inherits IPresenter

	''' <summary>
	''' Gets the mode's description.
	''' </summary>
	ReadOnly Property Description As String

	''' <summary>
	''' Gets the mode's tooltip.
	''' </summary>
	ReadOnly Property ToolTip As String

	''' <summary>
	''' Gets a reference to the command use to activate the mode.
	''' </summary>
	ReadOnly Property ActivateModeCommand As Windows.Input.ICommand

End Interface
