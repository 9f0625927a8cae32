Public Class ShowAboutDialogCommand
    Inherits ServicePresenterCommand

#Region "Construction"

    Public Sub New(parent As ServicePresenter)
        MyBase.New(parent, "About", "About GarneRia Software Network License Manager")
        CanExecute = True
    End Sub

#End Region

#Region "Execute"

    ''' <summary>
    ''' Shown modeless, so each click opens another About dialog.
    ''' </summary>
    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        Dim dialog As New AboutDialog()
        dialog.Version = My.Application.Info.Version.ToString()
        dialog.Copyright = My.Application.Info.Copyright.ToString()
        ' HostId is read from the presenter at click time, not cached.
        dialog.HostId = ServicePresenter.HostId

        dialog.Show()
    End Sub

#End Region

End Class
