Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

''' <summary>
''' Shows the application's About dialog.
''' </summary>
Public Class ShowAboutDialogCommand
    Inherits ApplicationMenuItem

    Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
        MyBase.New(parent, applicationPresenter)
        CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        Dim dialog = ApplicationPresenter.Application.CreateAboutDialog()
        If dialog IsNot Nothing Then dialog.Show(True)
    End Sub

End Class
