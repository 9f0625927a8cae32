''' <summary>
''' Common shape of document manager modes: home, apply and cancel commands, a profile user
''' interface, and a table view.
''' </summary>
Public Interface IDocumentManagerModePresenter
    Inherits Application.IPresenter
    ReadOnly Property HomeCommand() As Application.ICommandPresenter
    ReadOnly Property ApplyCommand() As Application.ICommandPresenter
    ReadOnly Property CancelCommand() As Application.ICommandPresenter
    ''' <summary>
    ''' Show and hide commands toggle the view, while TableViewPresenter stays available either way.
    ''' </summary>
    ReadOnly Property ShowTableViewCommand() As Application.ICommandPresenter
    ReadOnly Property HideTableViewCommand() As Application.ICommandPresenter
    ReadOnly Property ProfileUserInterface() As IProfileUserInterfacePresenter
    ReadOnly Property TableViewPresenter() As ITableViewPresenter
End Interface
