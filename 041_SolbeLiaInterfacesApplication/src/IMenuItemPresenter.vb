''' <summary>
''' Position is an Integer?, so an item may have no position at all. Children holds nested
''' items.
''' </summary>
Public Interface IMenuItemPresenter
	Inherits ICommandPresenter

	''' <summary>
	''' Gets the checked status.
	''' </summary>
	ReadOnly Property IsChecked As Boolean

	''' <summary>
	''' Gets the position.
	''' </summary>
	ReadOnly Property Position As Integer?

	''' <summary>
	''' Gets the children.
	''' </summary>
	ReadOnly Property Children As MenuItemPresenterCollection

End Interface
