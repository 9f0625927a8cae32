' Tools menu group that looks up two modes by type among the application's available modes. The
' activation mode gets a dialog item with an extra True argument, and the settings mode gets a
' plain activation item.
Imports SolbeLia.Library.Application
Imports SolbeLia.Interfaces.Application

Public Class ToolsGroup
    Inherits ApplicationMenuItem

    Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
        MyBase.New(parent, applicationPresenter)

        Dim mode As IApplicationModeDescriptor = applicationPresenter.Application.AvailableModes.Item(GetType(ActivationMode))
        Children.Add(New ActivateModeAsDialogMenuItem(Me, applicationPresenter, mode, True))

        mode = applicationPresenter.Application.AvailableModes.Item(GetType(AutomateWorksSettingsMode))
        Children.Add(New ActivateModeMenuItem(Me, applicationPresenter, mode))
        Me.CanExecute = True

    End Sub

End Class
