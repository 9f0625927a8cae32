''' <summary>
''' Command presenter carrying a command list name, the kind of name IWorkbookPresenter.Run accepts.
''' </summary>
Public Interface IRunButtonPresenter
    Inherits SolbeLia.Interfaces.Application.ICommandPresenter

    Property CommandListName As String

End Interface
