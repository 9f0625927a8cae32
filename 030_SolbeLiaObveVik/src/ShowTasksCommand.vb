' Shows the copy mode's workers in a window headed "Tasks". It wraps the workers in a list
' presenter and gets a window from the user-interface factory. A view for that presenter comes
' from the view factory, with both factories resolved from the Enterprise Library container, and
' the window is then shown.
Imports SolbeLia.Interfaces
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Common
Imports Microsoft.Practices.EnterpriseLibrary.Common.Configuration

Public Class ShowTasksCommand
    Inherits SolbeLia.Library.CommandPresenterBase

    Private _copyMode As CopyMode

#Region "Init"

    Friend Sub New(copyMode As CopyMode)
        MyBase.New("Modes.CopyMode.ShowTasksCommand")

        _copyMode = copyMode

        CanExecute = True

    End Sub

#End Region

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        Dim workers = _copyMode.Workers

        ' A fresh presenter, window and view are built on every execution.
        Dim presenter = New TaskWorkerListPresenter(workers)

        'Create UserInterface
        Dim userInterfaceFactory = EnterpriseLibraryContainer.Current.GetInstance(Of IUserInterfaceFactory)()
        Dim UI = userInterfaceFactory.CreateUserInterface(UserInterfaceType.Window)
        UI.Header = "Tasks"

        'Create View
        Dim viewFactory = EnterpriseLibraryContainer.Current.GetInstance(Of IViewFactory)()
        Dim view = viewFactory.CreateView(presenter)
        UI.View = view

        'Show UI
        UI.Show(False)

    End Sub


End Class
