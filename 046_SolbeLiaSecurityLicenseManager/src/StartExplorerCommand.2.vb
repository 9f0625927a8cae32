' Ensures the license file directory exists and then opens it in Windows Explorer, running the
' base command's execution step first.
Imports System.IO

Public Class StartExplorerCommand
    Inherits ServicePresenterCommand

#Region "Construction"

    Public Sub New(parent As ServicePresenter)
        MyBase.New(parent, "Open...", "Start Windows Explorer to License File Directory")
        ' Always enabled, since the directory is created on demand when it is missing.
        CanExecute = True
    End Sub

#End Region

#Region "Execute"

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        ' Created first so Explorer always opens an existing license folder.
        Dim dir As New DirectoryInfo(ServicePresenter.LicenseFileDirectoryName)
        If Not dir.Exists Then
            dir.Create()
        End If

        ' The directory name goes to explorer.exe as its argument, so Explorer opens at that
        ' folder.
        Dim start As New ProcessStartInfo("explorer.exe", ServicePresenter.LicenseFileDirectoryName)
        Dim launcher As New Process()
        launcher.StartInfo = start
        ' Start returns without waiting for Explorer to exit.
        launcher.Start()
    End Sub

#End Region

End Class
