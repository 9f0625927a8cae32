' Toolbar command that opens the activation manager's license directory in Windows Explorer. It is
' enabled or disabled as that directory appears on disk or goes missing.
Imports System.ComponentModel
Imports System.IO

Namespace SolbeLia.Library.Application
Public Class OpenLicenseDirectoryToExplorerCommand
    Inherits CommandPresenterBase

    Private WithEvents _activationManagerPresenter As ActivationManagerPresenter
    Friend ReadOnly Property ActivationManagerPresenter() As ActivationManagerPresenter
        Get
            Return _activationManagerPresenter
        End Get
    End Property

    Friend Sub New(ByVal parent As ActivationManagerPresenter)
        MyBase.New(parent.ServiceContainer, "Security.Commands.Open")
        _activationManagerPresenter = parent
        ' Starts enabled; it stays that way until the presenter first reports a change to the
        ' directory name.
        Me.CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(ByVal parameter As Object)
        OnExecuting(EventArgs.Empty)

        ' The parent of the System folder is the Windows directory, so this resolves to, for
        ' example, C:\Windows\System32\..\Explorer.exe. The license directory is passed as
        ' Explorer's argument.
        Dim s As String = String.Format("{0}\..\Explorer.exe", Environment.GetFolderPath(Environment.SpecialFolder.System))
        Dim psi As New ProcessStartInfo(s, _activationManagerPresenter.LicenseFileDirectoryName) With {
            .CreateNoWindow = True
        }

        Dim explorerProcess As New Process With {
            .StartInfo = psi
        }
        explorerProcess.Start()
        OnExecuted(EventArgs.Empty)
    End Sub

    ' Watches the LicenseFileDirectoryName for change that can activate or deactivate the button.
    Private Sub _parent_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _activationManagerPresenter.PropertyChanged
        ' Only a LicenseFileDirectoryName change is acted on. The new path is checked on disk, so
        ' naming a folder that does not exist yet leaves the command disabled.
        Dim propertyName As String = e.PropertyName
        Select Case propertyName
            Case "LicenseFileDirectoryName"
                Dim dirInfo As New DirectoryInfo(_activationManagerPresenter.LicenseFileDirectoryName)
                If dirInfo.Exists Then
                    Me.CanExecute = True
                Else
                    Me.CanExecute = False
                End If
        End Select
    End Sub

End Class
End Namespace
