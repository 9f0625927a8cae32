Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.Library.Application
''' <summary>
''' Menu item that shows the application's About dialog, one at a time: the item is disabled while
''' the dialog is open.
''' </summary>
Public Class ShowAboutDialogCommand
    Inherits ApplicationMenuItem

    Private WithEvents _aboutDialog As IUserInterface

    Public Sub New(ByVal parent As IMenuItemPresenter, ByVal applicationPresenter As IApplicationPresenter)
        MyBase.New(parent, applicationPresenter)
        Me.CanExecute = True
    End Sub

    Private Sub _aboutDialog_Terminated(ByVal sender As Object, ByVal e As System.EventArgs) Handles _aboutDialog.Terminated
        _aboutDialog = Nothing
        Me.CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(ByVal parameter As Object)
        MyBase.DoExecute(parameter)
        _aboutDialog = Me.ApplicationPresenter.Application.CreateAboutDialog()
        If _aboutDialog Is Nothing Then Return
        Me.CanExecute = False
        _aboutDialog.Show(True)
    End Sub
End Class
End Namespace
