' Command that releases the workstation's license once the user confirms. When the license came
' from the activation server, it first asks the server to release it. It then checks the license
' in and deletes the local license files through the activation manager presenter. A busy flag
' keeps the command disabled while it runs.
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.Library.Application
Public Class ReleaseLicenseCommand
    Inherits CommandPresenterBase

    ''' <summary>
    ''' Translation keys for the confirmation text and caption, resolved through the presenter's
    ''' TranslationProvider at execution time.
    ''' </summary>
    Const releaseWarningPath As String = "Security.Commands.Release.WarningMessage.Text"
    Const releaseWarningCaption As String = "Security.Commands.Release.WarningMessage.Caption"

    Private WithEvents _license As ILicense
    Private WithEvents _activationManagerPresenter As ActivationManagerPresenter
    Private _executingCommand As Boolean

    Friend ReadOnly Property ActivationManagerPresenter() As ActivationManagerPresenter
        Get
            Return _activationManagerPresenter
        End Get
    End Property
    Friend Sub New(ByVal parent As ActivationManagerPresenter)
        MyBase.New(parent.ServiceContainer, "Security.Commands.Release")
        _activationManagerPresenter = parent
        _license = _activationManagerPresenter.License
        ' Sets the initial enabled state; _executingCommand starts False, so the command begins
        ' enabled.
        UpdateState()
    End Sub

    Private Sub _license_LicenseTypeChanged(ByVal sender As Object, ByVal e As LicenseTypeChangedEventArgs) Handles _license.LicenseTypeChanged
        UpdateState()
    End Sub

    Private Sub UpdateState()
        ' Disabled only while DoExecute is running; a license type change just re-evaluates this
        ' flag.
        If _executingCommand Then
            Me.CanExecute = False
        Else
            Me.CanExecute = True
        End If
    End Sub

    Protected Overrides Sub DoExecute(ByVal parameter As Object)
        OnExecuting(EventArgs.Empty)
        Dim warningMessage As String = Me.ActivationManagerPresenter.TranslationProvider.Translate(releaseWarningPath)
        Dim warningCaption As String = Me.ActivationManagerPresenter.TranslationProvider.Translate(releaseWarningCaption)
        Dim forceOperation As Boolean = False
        ' Only a boxed Boolean skips the dialog. For example, True skips it, while the string
        ' "True" or Nothing still asks.
        If parameter IsNot Nothing AndAlso parameter.GetType Is GetType(Boolean) Then
            forceOperation = CBool(parameter)
        End If

        ' The dialog defaults to No, and any answer other than No goes ahead.
        If forceOperation OrElse System.Windows.Forms.MessageBox.Show(warningMessage, warningCaption, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button2) <> System.Windows.Forms.DialogResult.No Then
            Try
                _executingCommand = True
                UpdateState()
                Dim proceed As Boolean = True
                ' Only server-sourced licenses need the server call first. If it returns False,
                ' checkin and deletion are skipped and the local files stay.
                If _activationManagerPresenter.Source = LicenseSource.ActivationServer Then
                    proceed = _activationManagerPresenter.DoReleaseLicense()
                End If
                If proceed Then
                    Me.ActivationManagerPresenter.License.Checkin()
                    Me.ActivationManagerPresenter.DeleteLicenseFiles()
                End If
                OnExecuted(EventArgs.Empty)
            Catch ex As IO.IOException
                Throw New UserFriendlyException("Failed to release license: " & vbCrLf & ex.Message, ex)
            Catch ex As UnauthorizedAccessException
                Throw New UserFriendlyException("Failed to release license: " & vbCrLf & ex.Message, ex)
            Catch ex As ReleaseFailedException
            Finally
                ' Runs on success and failure alike: it re-enables the command and refreshes the
                ' presenter's activated state.
                _executingCommand = False
                UpdateState()
                Me.ActivationManagerPresenter.UpdateIsActivated()
                OnExecuted(EventArgs.Empty)
            End Try
        End If
    End Sub
End Class
End Namespace
