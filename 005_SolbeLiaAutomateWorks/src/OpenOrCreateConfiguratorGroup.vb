' Menu group with three configurator commands, added in this order: open for running, open for
' editing, and create new. Each child gets this group as parent, and the group is marked
' executable.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

Public Class OpenOrCreateConfiguratorGroup
    Inherits ApplicationMenuItem

    Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
        MyBase.New(parent, applicationPresenter)

        Children.Add(New OpenConfiguratorForRunningCommand(Me, applicationPresenter))
        Children.Add(New OpenConfiguratorForEditingCommand(Me, applicationPresenter))
        Children.Add(New NewConfiguratorCommand(Me, applicationPresenter))
        Me.CanExecute = True

    End Sub
End Class
