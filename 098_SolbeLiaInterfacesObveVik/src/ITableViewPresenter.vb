''' <summary>
''' A table view that can be attached to or detached from its view.
''' </summary>
Public Interface ITableViewPresenter
    Inherits Application.IPresenter
    ReadOnly Property AttachViewCommand() As Application.ICommandPresenter
    ReadOnly Property DetachViewCommand() As Application.ICommandPresenter
End Interface
