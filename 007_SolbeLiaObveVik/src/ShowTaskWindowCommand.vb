' A menu command that opens one task window at a time: running it creates and shows the window and
' disables itself until the window raises Terminated.
Namespace SolbeLia.ObveVik
Public Class ShowTaskWindowCommand
    Inherits SolbeLia.Library.Application.ApplicationMenuItem

    ''' <summary>
    ''' Shared, so one open window blocks this command in every instance; only the opening instance
    ''' is re-evaluated on termination.
    ''' </summary>
    Private Shared _taskWindow As SolbeLia.Interfaces.Application.IUserInterface

    Sub New(parent As SolbeLia.Interfaces.Application.IMenuItemPresenter, applicationPresenter As ApplicationPresenter)
        MyBase.New(parent, applicationPresenter)
    End Sub
    Sub New(applicationPresenter As SolbeLia.Interfaces.Application.IApplicationPresenter, localizationPath As String)
        MyBase.New(Nothing, applicationPresenter, localizationPath)
    End Sub

    Protected Overrides Sub UpdateState()
        CanExecute = _taskWindow Is Nothing
    End Sub
    Protected Overloads Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        _taskWindow = DirectCast(ApplicationPresenter.Application, Application).CreateTaskWindow()
        ' Attached before Show, so the field is cleared whenever the window terminates.
        AddHandler _taskWindow.Terminated, Sub()
                                               _taskWindow = Nothing
                                               UpdateState()
                                           End Sub
        _taskWindow.Show()
        ' Runs after the field is set, so the command becomes disabled.
        UpdateState()
        OnExecuted(EventArgs.Empty)
    End Sub

End Class
End Namespace
