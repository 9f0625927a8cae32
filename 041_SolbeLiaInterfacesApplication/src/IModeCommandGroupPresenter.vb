Imports System.Collections.Generic

''' <summary>
''' Commands holds IAvailableModePresenter items under one Header, the same item type the home
''' mode lists.
''' </summary>
Public Interface IModeCommandGroupPresenter
	Inherits IPresenter

	''' <summary>
	''' Gets the header.
	''' </summary>
	ReadOnly Property Header As String

	''' <summary>
	''' Gets the available commands.
	''' </summary>
	ReadOnly Property Commands As IEnumerable(Of IAvailableModePresenter)

End Interface
