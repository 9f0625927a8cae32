' Presenters and commands for the license activation screen. ActivationModePresenter builds an
' ActivationManagerPresenter from the values in the application's settings. It then copies each
' change the manager reports back into the matching setting, by property name. Each command holds
' the ActivationManagerPresenter it acts on and recomputes CanExecute from that presenter's
' PropertyChanged events or from the license's LicenseTypeChanged event. Browsing tests that a
' chosen folder is writable before it re-initializes the license manager and checks out a license.
' Releasing asks for confirmation, releases on the server when that is the source, then checks in
' and deletes the license files, and roaming borrows or returns a license depending on its current
' type.
Imports System.ComponentModel
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
''' <summary>
''' Ties the activation mode to its manager presenter, which is created in the constructor and
''' disposed along with this presenter.
''' </summary>
Public Class ActivationModePresenter
    Inherits PresenterBase
    Implements IActivationModePresenter

    ''' <summary>
    ''' Command that switches to the first available mode whose key contains "HomeMode"; it stays
    ''' Nothing when no mode matches.
    ''' </summary>
    Private _closeCommand As ICommandPresenter
    Private _activationMode As ActivationMode

    Friend Sub New(ByVal mode As ActivationMode)
        _activationMode = mode
        ' Keys are matched by substring, so both "HomeMode" and "HomeModeLite" would match, and
        ' First takes whichever the AvailableModes enumeration yields first.
        Dim filter = From md In mode.Application.AvailableModes
                     Where md.Key.Contains("HomeMode")
                     Select md

        ' Count > 0 is the check that matters: with no match, First would throw, so in that case
        ' _closeCommand is left Nothing.
        If (filter IsNot Nothing) AndAlso filter.Count > 0 Then
            Me._closeCommand = New Library.Application.ActivateModeCommandPresenter(mode.Application, filter.First, mode.Application.License, Nothing)
        End If

        ' Must run after _activationMode is set, because CreateActivationManager reads the
        ' application through the ActivationMode property.
        CreateActivationManager()

    End Sub

    Public ReadOnly Property CloseCommand As ICommandPresenter Implements IActivationModePresenter.CloseCommand
        Get
            Return _closeCommand
        End Get
    End Property

    Public ReadOnly Property ActivationMode As ActivationMode
        Get
            Return _activationMode
        End Get
    End Property

    ''' <summary>
    ''' WithEvents, so _activationManager_PropertyChanged is attached to whatever manager is
    ''' assigned to this field.
    ''' </summary>
    Private WithEvents _activationManager As IActivationManagerPresenter

    Private Sub CreateActivationManager()
        Dim app As IApplication = Me.ActivationMode.Application

        ' The manager starts with the values saved in Settings, and edits flow back through the
        ' PropertyChanged handler below, which keeps the settings and the manager in step.
        _activationManager = New ActivationManagerPresenter(app.LicenseManager, app.License) With
            {.Source = app.Settings.LicenseSource,
             .LicenseFileDirectoryName = app.Settings.LicenseFileDirectoryName,
             .ActivationServerUrl = app.Settings.ActivationServerUrl,
             .ActivationCode = app.Settings.ActivationCode,
             .LicenseManagerPort = app.Settings.LicenseManagerPort,
             .LicenseManagerUrl = app.Settings.LicenseManagerUrl,
             .LicenseManagerHostId = app.Settings.LicenseManagerHostId}
    End Sub

    Public ReadOnly Property ActivationManager As IActivationManagerPresenter Implements IActivationModePresenter.ActivationManager
        Get
            Return _activationManager
        End Get
    End Property

    Public ReadOnly Property LicenseIsValid As Boolean Implements IActivationModePresenter.LicenseIsValid
        Get
            ' Returns False rather than throwing when the application or its license is missing.
            Return (_activationMode.Application IsNot Nothing) AndAlso (_activationMode.Application.License IsNot Nothing) AndAlso _activationMode.Application.License.IsValid
        End Get
    End Property

    ''' <summary>
    ''' Stores each listed manager property in the setting of the same name; any other property name
    ''' is ignored.
    ''' </summary>
    Private Sub _activationManager_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _activationManager.PropertyChanged
        Dim app = ActivationMode.Application
        Select Case e.PropertyName
            Case "Source"
                app.Settings.LicenseSource = _activationManager.Source

            Case "LicenseManagerUrl"
                app.Settings.LicenseManagerUrl = _activationManager.LicenseManagerUrl

            Case "LicenseManagerPort"
                app.Settings.LicenseManagerPort = _activationManager.LicenseManagerPort

            Case "LicenseManagerHostId"
                app.Settings.LicenseManagerHostId = _activationManager.LicenseManagerHostId

            Case "LicenseFileDirectoryName"
                app.Settings.LicenseFileDirectoryName = _activationManager.LicenseFileDirectoryName

            Case "ActivationServerUrl"
                app.Settings.ActivationServerUrl = _activationManager.ActivationServerUrl

            Case "ActivationCode"
                app.Settings.ActivationCode = _activationManager.ActivationCode
        End Select
    End Sub

#Region "IDisposable Support"
    ''' <summary>
    ''' Disposes the base first, then the manager created in the constructor.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)

        _activationManager.Dispose()
    End Sub
#End Region

End Class

''' <summary>
''' Lets the user pick a new license file directory; it is enabled only while the manager reports it
''' is not activated.
''' </summary>
Public Class BrowseForLicenseFileDirectoryCommand
    Inherits CommandPresenterBase

    Friend Sub New(ByVal parent As ActivationManagerPresenter)
        MyBase.New("Security.Commands.Browse")
        _activationManagerPresenter = parent
        ' Sets the first CanExecute from IsActivated; later changes arrive through
        ' _parent_PropertyChanged.
        UpdateState()
    End Sub

    Private WithEvents _activationManagerPresenter As ActivationManagerPresenter

    Friend ReadOnly Property ActivationManagerPresenter As ActivationManagerPresenter
        Get
            Return _activationManagerPresenter
        End Get
    End Property

    Protected Overrides Sub DoExecute(parameter As Object)

        OnExecuting(EventArgs.Empty)

        ' Changing the directory while a valid license is held asks for confirmation first. No is
        ' the default button, and answering No ends the command without raising Executed.
        If (Me._activationManagerPresenter.License IsNot Nothing) AndAlso Me._activationManagerPresenter.License.IsValid Then
            Dim message As String = Me.ActivationManagerPresenter.TranslationProvider.Translate("Security.Commands.Browse.WarningMessage.Message")
            Dim caption As String = Me.ActivationManagerPresenter.TranslationProvider.Translate("Security.Commands.Browse.WarningMessage.Caption")
            Dim result As DialogResult = MessageBox.Show(message,
                                                         caption,
                                                         MessageBoxButtons.YesNo,
                                                         MessageBoxIcon.Warning,
                                                         MessageBoxDefaultButton.Button2)
            If result = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If
        End If

        Using dlg As New FolderBrowserDialog
            dlg.SelectedPath = Me.ActivationManagerPresenter.LicenseFileDirectoryName

            Dim confirm As Boolean = False

            ' Loops until a writable folder is chosen or the dialog is cancelled; after an access
            ' error the message is shown and the dialog opens again.
            While Not confirm
                Select Case dlg.ShowDialog
                    Case DialogResult.OK
                        Dim directoryName As String = dlg.SelectedPath
                        ' Runs on every OK click, before the write test.
                        UsageProxy.ObveVik6.ActivateLicenseMode.ChangeLicenseFileDirectory(directoryName)
                        ' Writability probe: choosing C:\Licenses, for example, writes and then
                        ' deletes C:\Licenses\test.txt.
                        Dim filePathName As String = $"{directoryName}\test.txt"
                        Try
                            Using outFile As New System.IO.StreamWriter(filePathName)
                                outFile.WriteLine("Test")
                                outFile.Close()
                            End Using

                            System.IO.File.Delete(filePathName)
                            ' confirm becomes True only after both the write and the delete
                            ' succeed.
                            confirm = True

                        Catch uax As UnauthorizedAccessException
                            Dim ex As UnauthorizedAccessException = uax

                            Dim errorMessage As New System.Text.StringBuilder
                            errorMessage.AppendLine(ex.Message)

                            MessageBox.Show(errorMessage.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

                        Catch ex As Exception
                            Throw
                        Finally
                            ' Removes the probe file even when the write threw partway through, so
                            ' a failed attempt leaves no test.txt behind.
                            If System.IO.File.Exists(filePathName) Then
                                System.IO.File.Delete(filePathName)
                            End If
                        End Try
                    Case DialogResult.Cancel
                        Exit While
                End Select

            End While

            If confirm Then
                Try
                    ' Only a confirmed folder is stored. Initialize then receives that directory,
                    ' read back through the property, together with the activation server URL, and
                    ' the license is checked out afterwards.
                    Me._activationManagerPresenter.LicenseFileDirectoryName = dlg.SelectedPath
                    Me.ActivationManagerPresenter.LicenseManager.Initialize(Me.ActivationManagerPresenter.LicenseFileDirectoryName, Me.ActivationManagerPresenter.ActivationServerUrl)

                    Me._activationManagerPresenter.License.Checkout()
                Catch cfx As CheckoutFailedException
                    ' A checkout failure goes to TranslateSecurityResult instead of propagating;
                    ' other exceptions still propagate.
                    Me._activationManagerPresenter.TranslateSecurityResult(cfx.Result)
                Catch ex As Exception
                    Throw
                End Try

            End If

        End Using

        OnExecuted(EventArgs.Empty)

    End Sub

    Private Sub UpdateState()
        ' Browsing is enabled exactly when IsActivated is False.
        If Me._activationManagerPresenter.IsActivated Then
            Me.CanExecute = False
        Else
            Me.CanExecute = True
        End If
    End Sub

    Private Sub _parent_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _activationManagerPresenter.PropertyChanged
        Select Case e.PropertyName
            Case "IsActivated"
                UpdateState()
        End Select
    End Sub
End Class

''' <summary>
''' Opens the current license file directory in Windows Explorer.
''' </summary>
Public Class OpenLicenseDirectoryToExplorerCommand
    Inherits CommandPresenterBase

    Friend Sub New(ByVal parent As ActivationManagerPresenter)
        MyBase.New("Security.Commands.Open")
        _activationManagerPresenter = parent
        ' Starts enabled; the folder's existence is checked only when LicenseFileDirectoryName
        ' changes.
        Me.CanExecute = True
    End Sub

    Private WithEvents _activationManagerPresenter As ActivationManagerPresenter

    Friend ReadOnly Property ActivationManagerPresenter As ActivationManagerPresenter
        Get
            Return _activationManagerPresenter
        End Get
    End Property

    Protected Overrides Sub DoExecute(parameter As Object)
        OnExecuting(EventArgs.Empty)
        UsageProxy.ObveVik6.ActivateLicenseMode.OpenLicenseDirectory()
        ' Explorer is found relative to the system folder: C:\Windows\System32, for example, gives
        ' C:\Windows\System32\..\Explorer.exe, which resolves to C:\Windows\Explorer.exe.
        Dim explorer As String = Environment.GetFolderPath(Environment.SpecialFolder.System) & "\..\Explorer.exe"

        ' The directory path is passed to Explorer as its command-line argument.
        Dim psi As System.Diagnostics.ProcessStartInfo = New System.Diagnostics.ProcessStartInfo(explorer, Me._activationManagerPresenter.LicenseFileDirectoryName)
        psi.CreateNoWindow = True

        Dim proc As System.Diagnostics.Process = New System.Diagnostics.Process
        proc.StartInfo = psi
        proc.Start()
        OnExecuted(EventArgs.Empty)
    End Sub

    Private Sub _parent_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _activationManagerPresenter.PropertyChanged
        Select Case e.PropertyName
            Case "LicenseFileDirectoryName"
                Dim directory As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(Me._activationManagerPresenter.LicenseFileDirectoryName)
                If directory.Exists Then
                    CanExecute = True
                Else
                    CanExecute = False
                End If

        End Select
    End Sub
End Class

''' <summary>
''' Gives up the current license after confirmation, then checks it in and removes its files.
''' </summary>
Public Class ReleaseLicenseCommand
    Inherits CommandPresenterBase

    ''' <summary>
    ''' Translation keys for the confirmation prompt and for the notice shown when a release fails.
    ''' </summary>
    Private Const releaseWarningPath As String = "Security.Commands.Release.WarningMessage.Text"
    Private Const releaseWarningCaption As String = "Security.Commands.Release.WarningMessage.Caption"
    Private Const releaseFailedPath As String = "Security.Commands.Release.ReleaseFailedMessage.Text"
    Private Const releaseFailedCaption As String = "Security.Commands.Release.ReleaseFailedMessage.Caption"

    Friend Sub New(ByVal parent As ActivationManagerPresenter)
        MyBase.New("Security.Commands.Release")
        _activationManagerPresenter = parent
        ' Keeps the license taken at construction; this instance is the one whose
        ' LicenseTypeChanged event is handled.
        Me._license = _activationManagerPresenter.License
        UpdateState()
    End Sub

    Private WithEvents _license As ILicense
    Private WithEvents _activationManagerPresenter As ActivationManagerPresenter

    Friend ReadOnly Property ActivationManagerPresenter As ActivationManagerPresenter
        Get
            Return _activationManagerPresenter
        End Get
    End Property

    ''' <summary>
    ''' True while DoExecute runs, so that UpdateState keeps the command disabled and it cannot run
    ''' again meanwhile.
    ''' </summary>
    Private _executingCommand As Boolean

    Private Sub _license_LicenseTypeChanged(sender As Object, e As LicenseTypeChangedEventArgs) Handles _license.LicenseTypeChanged
        UpdateState()
    End Sub

    Private Sub UpdateState()
        ' The license type does not affect the result; only the executing flag does.
        If _executingCommand Then
            CanExecute = False
            Exit Sub
        End If
        CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)

        OnExecuting(EventArgs.Empty)

        UsageProxy.ObveVik6.ActivateLicenseMode.ReleaseLicense()

        Dim message As String = Me.ActivationManagerPresenter.TranslationProvider.Translate(releaseWarningPath)
        Dim caption As String = Me.ActivationManagerPresenter.TranslationProvider.Translate(releaseWarningCaption)

        Dim noConfirm As Boolean = False
        ' Only a Boolean True skips the confirmation. Nothing, the string "True" or any other type
        ' leaves the prompt on.
        If (parameter IsNot Nothing) AndAlso (parameter.GetType Is GetType(Boolean)) Then
            noConfirm = CType(parameter, Boolean)
        End If

        If Not noConfirm Then
            Dim result As DialogResult = MessageBox.Show(message,
                                                         caption,
                                                         MessageBoxButtons.YesNo,
                                                         MessageBoxIcon.Warning,
                                                         MessageBoxDefaultButton.Button2)
            ' Returning here happens before the executing flag is set, so neither state updates
            ' nor Executed follow.
            If result = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If
        End If

        Try
            _executingCommand = True
            UpdateState()

            ' Only licenses from the activation server are released remotely; other sources go
            ' straight to check-in.
            If _activationManagerPresenter.Source = LicenseSource.ActivationServer Then
                Try
                    Me.ActivationManagerPresenter.License.Release()
                Catch rfx As ReleaseFailedException
                    message = Me.ActivationManagerPresenter.TranslationProvider.Translate(releaseFailedPath)
                    caption = Me.ActivationManagerPresenter.TranslationProvider.Translate(releaseFailedCaption)
                    ' After the notice the exception is rethrown, which skips check-in and file
                    ' deletion; the outer Catch then absorbs it.
                    MessageBox.Show(message, caption, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Throw
                End Try
            End If

            Me.ActivationManagerPresenter.License.Checkin()
            Me.ActivationManagerPresenter.DeleteLicenseFiles()

            OnExecuted(EventArgs.Empty)
        Catch ex As ReleaseFailedException
        Finally
            ' Runs on both success and failure: clears the flag, re-enables the command and
            ' refreshes IsActivated on the manager.
            _executingCommand = False
            UpdateState()
            Me.ActivationManagerPresenter.UpdateIsActivated()
            OnExecuted(EventArgs.Empty)
        End Try
    End Sub
End Class

''' <summary>
''' Toggles roaming: a floating license is borrowed for RoamDays days, and a roaming license is
''' returned.
''' </summary>
Public Class RoamCommand
    Inherits CommandPresenterBase

    Friend Sub New(ByVal parent As ActivationManagerPresenter)
        MyBase.New()
        _activationManagerPresenter = parent
        Me._license = _activationManagerPresenter.License
        UpdateState()
    End Sub

    Private WithEvents _license As ILicense
    Private _activationManagerPresenter As ActivationManagerPresenter

    Friend ReadOnly Property ActivationManagerPresenter As ActivationManagerPresenter
        Get
            Return _activationManagerPresenter
        End Get
    End Property

    ''' <summary>
    ''' Number of days requested when borrowing, 7 unless set; it is passed unchanged to
    ''' License.Roam.
    ''' </summary>
    Private _roamDays As Integer = 7
    Public Property RoamDays As Integer
        Get
            Return _roamDays
        End Get
        Set(ByVal value As Integer)
            _roamDays = value
        End Set
    End Property

    Private _executingCommand As Boolean

    Protected Overrides Sub DoExecute(parameter As Object)

        OnExecuting(EventArgs.Empty)

        Try
            _executingCommand = True
            UpdateState()

            ' License types other than Floating and Roaming do nothing apart from the state
            ' updates.
            Select Case _activationManagerPresenter.License.LicenseType
                Case LicenseType.Floating
                    Try
                        UsageProxy.ObveVik6.ActivateLicenseMode.BorrowLicense()
                        _activationManagerPresenter.License.Roam(_roamDays)
                    Catch rfx As RoamingFailedException
                        ' Roaming failures are translated for the user and not rethrown, so
                        ' Executed is still raised.
                        _activationManagerPresenter.TranslateSecurityResult(rfx.Result)
                    Catch ex As Exception
                        Throw
                    Finally
                        ' While _executingCommand is still True this only keeps CanExecute False;
                        ' the outer Finally re-enables the command.
                        UpdateState()
                    End Try
                Case LicenseType.Roaming
                    Try
                        UsageProxy.ObveVik6.ActivateLicenseMode.ReturnLicense()
                        _activationManagerPresenter.License.ReturnRoaming(False)
                    Catch rfx As RoamingFailedException
                        _activationManagerPresenter.TranslateSecurityResult(rfx.Result)
                    Catch ex As Exception
                        Throw
                    Finally
                        UpdateState()
                    End Try
            End Select
        Finally
            _executingCommand = False
            UpdateState()
        End Try

        OnExecuted(EventArgs.Empty)
    End Sub

    Private Sub _license_LicenseTypeChanged(sender As Object, e As LicenseTypeChangedEventArgs) Handles _license.LicenseTypeChanged
        UpdateState()
    End Sub

    Friend Sub UpdateState()

        ' While executing, the command stays disabled and the header and tooltip are left
        ' unchanged.
        If _executingCommand Then
            CanExecute = False
            Exit Sub
        End If

        ' Header and tooltip are looked up by the current license type: a Floating license reads
        ' "Security.Commands.Roam.Floating.Header", because enum interpolation uses the member
        ' name.
        Dim headerPath As String = $"Security.Commands.Roam.{_activationManagerPresenter.License.LicenseType}.Header"
        Dim toolTipPath As String = $"Security.Commands.Roam.{_activationManagerPresenter.License.LicenseType}.Tooltip"
        Me.Header = Me.ActivationManagerPresenter.TranslationProvider.Translate(headerPath)
        Me.ToolTip = Me.ActivationManagerPresenter.TranslationProvider.Translate(toolTipPath)
        CanExecute = True

    End Sub

End Class

''' <summary>
''' Menu item that asks the application to start license activation.
''' </summary>
Public Class ShowActivationDialogCommand
    Inherits Library.Application.ApplicationMenuItem

    Sub New(parent As Interfaces.Application.IMenuItemPresenter, applicationPresenter As Interfaces.Application.IApplicationPresenter)
        ' The item key is built from the type name and becomes "ActivateMode_ActivationMode".
        MyBase.New(parent, applicationPresenter, Nothing, $"ActivateMode_{GetType(ActivationMode).Name}")
        Me.CanExecute = True
    End Sub

    Private WithEvents _aboutDialog As IUserInterface

    Private Sub _aboutDialog_Terminated(sender As Object, e As EventArgs) Handles _aboutDialog.Terminated
        Me._aboutDialog = Nothing
        Me.CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        ' Runs the base menu-item behaviour first, then raises the activation request on the
        ' application.
        Me.ApplicationPresenter.Application.RequestActivatingLicense(New RequestActivatingLicenseEventArgs(String.Empty))
    End Sub
End Class

End Namespace
