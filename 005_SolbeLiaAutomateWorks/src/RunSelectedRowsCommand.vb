' Always-enabled menu command that, after the base execution, switches the application into run
' mode with both flags True. RunConfiguratorCommand makes the same call with the first flag False.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application
Public Class RunSelectedRowsCommand
    Inherits ApplicationMenuItem

    Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
        MyBase.New(parent, applicationPresenter)
    End Sub

    Public Sub New(applicationPresenter As IApplicationPresenter, localizationPath As String)
        MyBase.New(applicationPresenter, localizationPath)
    End Sub

    Protected Overrides Sub UpdateState()
        MyBase.UpdateState()
        CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        ' The fully qualified cast throws InvalidCastException if the application is of another
        ' type.
        Dim iApp = DirectCast(ApplicationPresenter.Application, SolbeLia.AutomateWorks.Application)
        iApp.ActivateRunMode(True, True)
    End Sub

End Class
