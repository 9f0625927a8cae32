' Menu item that starts license activation by passing an activation request to the application.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security

Namespace SolbeLia.Library.Application
Public Class ShowActivationDialogCommand
    Inherits ApplicationMenuItem

    Private WithEvents _aboutDialog As IUserInterface

    Public Sub New(ByVal parent As IMenuItemPresenter, ByVal applicationPresenter As SolbeLia.Interfaces.Application.IApplicationPresenter)
        ' The item key is built from the type name, which gives "ActivateMode_ActivationMode".
        MyBase.New(parent, applicationPresenter, Nothing, String.Format("ActivateMode_{0}", GetType(ActivationMode).Name))
        Me.CanExecute = True
    End Sub

    Private Sub _aboutDialog_Terminated(ByVal sender As Object, ByVal e As System.EventArgs) Handles _aboutDialog.Terminated
        ' When the dialog raises Terminated, the reference is cleared and the item is enabled
        ' again.
        _aboutDialog = Nothing
        Me.CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(ByVal parameter As Object)
        MyBase.DoExecute(parameter)
        ' The base DoExecute runs first. The request then carries an empty string, so the menu
        ' passes no value of its own.
        Me.ApplicationPresenter.Application.RequestActivatingLicense(New RequestActivatingLicenseEventArgs(String.Empty))

    End Sub
End Class
End Namespace
