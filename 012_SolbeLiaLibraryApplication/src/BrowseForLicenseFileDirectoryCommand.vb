' Command that lets the user pick a new license file directory, warning first when the current
' license is already valid. It re-shows a folder dialog until the user cancels or picks a folder
' it can write a test file into. It then stores that folder on the activation manager,
' reinitializes the license manager with it and the activation server address, and checks the
' license out. The command is enabled only while the manager reports not activated, and it follows
' that state through the manager's PropertyChanged event.
Imports System.Text
Imports System.Windows.Forms
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Library.Application.ActivationManagerPresenter
Imports System.IO

Namespace SolbeLia.Library.Application
Public Class BrowseForLicenseFileDirectoryCommand
    Inherits CommandPresenterBase

    Friend Sub New(parent As ActivationManagerPresenter)
        MyBase.New(parent.ServiceContainer, "Security.Commands.Browse")
        Me._activationManagerPresenter = parent
        ' UpdateState reads the manager, so it must run after the field above is set.
        Me.UpdateState()
    End Sub

    Private WithEvents _activationManagerPresenter As ActivationManagerPresenter

    Friend ReadOnly Property ActivationManagerPresenter() As ActivationManagerPresenter
        Get
            Return Me._activationManagerPresenter
        End Get
    End Property

    Protected Overrides Sub DoExecute(parameter As Object)
        Me.OnExecuting(EventArgs.Empty)
        If Me._activationManagerPresenter.License IsNot Nothing AndAlso Me._activationManagerPresenter.License.IsValid Then
            Dim message As String = Me.ActivationManagerPresenter.TranslationProvider.Translate("Security.Commands.Browse.WarningMessage.Message")
            Dim caption As String = Me.ActivationManagerPresenter.TranslationProvider.Translate("Security.Commands.Browse.WarningMessage.Caption")
            ' The second button, No, is the default, so the change must be confirmed explicitly.
            ' Answering No returns before OnExecuted is raised.
            Dim result As DialogResult = MessageBox.Show(message, caption, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
            If result = DialogResult.No Then
                Exit Sub
            End If
        End If
        Using browserDialog As FolderBrowserDialog = New FolderBrowserDialog()
            ' The dialog starts on the directory currently configured.
            browserDialog.SelectedPath = Me.ActivationManagerPresenter.LicenseFileDirectoryName

            Dim isWritable As Boolean = False
            Do
                Dim browseResult As DialogResult = browserDialog.ShowDialog()
                Select Case browseResult
                    Case DialogResult.Cancel
                        Exit Do
                    Case DialogResult.OK
                        Dim directoryName As String = browserDialog.SelectedPath
                        ' Writability is probed by creating and deleting a file, for example
                        ' D:\Licenses\test.txt. A file already named test.txt there is overwritten
                        ' and then removed.
                        Dim testFilePath As String = String.Format("{0}\test.txt", directoryName)
                        Try
                            Using writer As StreamWriter = New StreamWriter(testFilePath)
                                writer.WriteLine("Test")
                                writer.Close()
                            End Using
                            File.Delete(testFilePath)
                            isWritable = True
                        Catch ex As UnauthorizedAccessException
                            Dim messageBuilder As StringBuilder = New StringBuilder()
                            messageBuilder.AppendLine(ex.Message)
                            MessageBox.Show(messageBuilder.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Catch ex As Exception
                            Throw
                        Finally
                            If File.Exists(testFilePath) = True Then
                                File.Delete(testFilePath)
                            End If
                        End Try
                End Select
            Loop Until isWritable = True
            ' False here means the user cancelled, so nothing is changed.
            If isWritable Then
                Try
                    Me._activationManagerPresenter.LicenseFileDirectoryName = browserDialog.SelectedPath
                    Me.ActivationManagerPresenter.LicenseManager.Initialize(Me.ActivationManagerPresenter.LicenseFileDirectoryName, Me.ActivationManagerPresenter.ActivationServerUri)
                    Me._activationManagerPresenter.License.Checkout()
                Catch ex As CheckoutFailedException
                    Me._activationManagerPresenter.TranslateSecurityResult(ex.Result)
                End Try
            End If
        End Using
        Me.OnExecuted(EventArgs.Empty)
    End Sub

    Private Sub UpdateState()
        If Me._activationManagerPresenter.IsActivated Then
            Me.CanExecute = False
        Else
            Me.CanExecute = True
        End If
    End Sub

    Private Sub _parent_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) _
        Handles _activationManagerPresenter.PropertyChanged
        Select Case e.PropertyName
            Case "IsActivated"
                Me.UpdateState()
        End Select
    End Sub
End Class
End Namespace
