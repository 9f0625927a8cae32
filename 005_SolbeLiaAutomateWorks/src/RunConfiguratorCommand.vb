' Always-enabled variant of EditConfiguratorCommand. Its mode activation replaces the base
' behaviour with a run-mode switch whose first flag is False.
Imports SolbeLia.Interfaces.Application
Public Class RunConfiguratorCommand
    Inherits EditConfiguratorCommand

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

    Public Overrides Sub ActivateMode()
        ' The cast throws if the application is not this project's Application type.
        Dim iApp = DirectCast(ApplicationPresenter.Application, Application)
        iApp.ActivateRunMode(False, True)
    End Sub

End Class
