' Command that makes sure the presenter's license file directory exists, then launches Windows
' Explorer on that folder as a separate process.
Imports System.Diagnostics
Imports System.IO

Public Class StartExplorerCommand : Inherits ServicePresenterCommand
    Public Sub New(parent As ServicePresenter)
        MyBase.New(parent, "Open...", "Start Windows Explorer to License File Directory")

        Me.CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        Dim di = New DirectoryInfo(Me.ServicePresenter.LicenseFileDirectoryName)

        ' The folder is created first so Explorer always has an existing directory to open.
        If Not di.Exists Then
            di.Create()
        End If

        ' Explorer gets the same presenter path as its command-line argument; the process is
        ' started but not waited on, so the command returns at once.
        Dim psi = New ProcessStartInfo("explorer.exe", Me.ServicePresenter.LicenseFileDirectoryName)
        Dim startInfo = New Process()
        startInfo.StartInfo = psi

        startInfo.Start()
    End Sub
End Class
