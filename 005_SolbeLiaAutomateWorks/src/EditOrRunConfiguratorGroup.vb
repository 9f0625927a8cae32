' Menu group that holds two commands, run configurator and then edit configurator, each created
' with this group as parent; the group itself is marked executable.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

Public Class EditOrRunConfiguratorGroup
    Inherits ApplicationMenuItem

    Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
        MyBase.New(parent, applicationPresenter)

        Children.Add(New RunConfiguratorCommand(Me, applicationPresenter))
        Children.Add(New EditConfiguratorCommand(Me, applicationPresenter))
        Me.CanExecute = True

    End Sub
End Class
