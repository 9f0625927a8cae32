Imports System.Collections.Generic

''' <summary>
''' Lists the modes as IAvailableModePresenter items, each with its own activation command.
''' </summary>
Public Interface IHomeModePresenter
	Inherits IPresenter

	''' <summary>
	''' Gets the mode header.
	''' </summary>
	ReadOnly Property Header As String

	''' <summary>
	''' Gets the available modes.
	''' </summary>
	ReadOnly Property AvailableModes As IEnumerable(Of IAvailableModePresenter)

End Interface
