''' <summary>
''' Pairs with CreateContextMenu, which builds its items from ICustomCommand entries.
''' </summary>
Public Interface IAddIn

	''' <summary>
	''' Generates the context menu.
	''' </summary>
	''' <param name="commands">The commands to display in the context menu.</param>
	Sub CreateContextMenu(commands As IEnumerable(Of ICustomCommand))

	''' <summary>
	''' Destroys the context menu items.
	''' </summary>
	Sub DestroyContextMenu()

End Interface
