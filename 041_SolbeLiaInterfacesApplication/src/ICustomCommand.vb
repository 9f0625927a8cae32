''' <summary>
''' A menu item with an Id. IAddIn.CreateContextMenu takes a sequence of these.
''' </summary>
Public Interface ICustomCommand
    Inherits IMenuItemPresenter

    ''' <summary>
    ''' Gets the command ID.
    ''' </summary>
    ReadOnly Property Id As String

End Interface
