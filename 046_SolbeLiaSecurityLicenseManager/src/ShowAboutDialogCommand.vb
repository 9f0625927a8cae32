Imports System
Imports SolbeLia.Library

Public Class ShowAboutDialogCommand : Inherits ServicePresenterCommand


    Public Sub New(parent As ServicePresenter)
        MyBase.New(parent, "About", "About GarneRia Software Network License Manager")

        ' Enabled from construction, so the command needs no state check before it can run.
        Me.CanExecute = True

    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        Dim dialog = New AboutDialog()

        dialog.Version = My.Application.Info.Version.ToString
        dialog.Copyright = My.Application.Info.Copyright.ToString

        dialog.HostId = Me.ServicePresenter.HostId

        ' Shown modelessly, so repeated clicks can open several about boxes.
        dialog.Show()
    End Sub

End Class
