' Navigation group with two mode-activation items, each resolved by type from the application's
' available modes. The worker home mode is passed an extra True argument, and the worker mode is
' added without it. The group itself is marked executable.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

Public Class WorkerNavigateGroup
    Inherits ApplicationMenuItem

    Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
        MyBase.New(parent, applicationPresenter)

        Dim mode As IApplicationModeDescriptor = applicationPresenter.Application.AvailableModes.Item(GetType(WorkerHomeMode))

        Children.Add(New ActivateModeMenuItem(Me, applicationPresenter, mode, True))

        mode = applicationPresenter.Application.AvailableModes.Item(GetType(WorkerMode))

        Children.Add(New ActivateModeMenuItem(Me, applicationPresenter, mode))
        Me.CanExecute = True

    End Sub

End Class
