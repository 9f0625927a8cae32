Imports System.Windows.Input

''' <summary>
''' This is both a presenter and a WPF ICommand. A view can bind it to a control's Command and
''' read Header, ToolTip and IconResourceKey from the same object.
''' </summary>
Public Interface ICommandPresenter
	Inherits IPresenter, ICommand

	''' <summary>
	''' Gets the presenter header.
	''' </summary>
	ReadOnly Property Header As String

	''' <summary>
	''' Gets the presenter's tooltip text.
	''' </summary>
	ReadOnly Property ToolTip As String

	''' <summary>
	''' Gets the resource key used to access the icon.
	''' </summary>
	ReadOnly Property IconResourceKey As String

	''' <summary>
	''' Gets the localization path.
	''' </summary>
	ReadOnly Property LocalizationPath As String


End Interface
