' Presents license activation state and commands to a view, wrapping the ILicenseManager and
' ILicense passed at construction and re-raising their property changes as its own notifications.
' IsActivated is recomputed from the .lic files in LicenseFileDirectoryName whenever the
' directory, license or manager changes. BeginCheckout disables most commands and runs
' CheckoutLicense on a worker thread, which initializes the manager, obtains a license according
' to Source and checks it out. Failures are shown through TranslateSecurityResult and
' UpdateMessage. Network address changes toggle the roam command, and Dispose detaches that
' handler and stops any running checkout.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Net.NetworkInformation
Imports System.Text
Imports SolbeLia.ObveVik.UsageProxy.ObveVik6
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Library
Imports SolbeLia.Library.Application
Imports Microsoft.Practices.Unity

Namespace SolbeLia.ObveVik

Public Class ActivationManagerPresenter
    Inherits PresenterBase
    Implements IActivationManagerPresenter


    ''' <summary>
    ''' Translation keys for TranslationProvider; securityResultTranslationPath is a prefix to which
    ''' a SecurityResult status name is appended.
    ''' </summary>
    Private Const securityResultTranslationPath As String = "Security.SecurityResults"
    Private Const licenseIsValidTrueValuePath As String = "Security.General.LicenseIsValidTrueValue"
    Private Const licenseIsValidFalseValuePath As String = "Security.General.LicenseIsValidFalseValue"
    Private Const checkingOutLicensePath As String = "Security.General.CheckingOutLicense"
    Private Const licensedVersionMessagePath As String = "Security.General.LicensedVersionMessage"
    Private Const licenseExpiresMessagePath As String = "Security.General.LicenseExpiresMessage"

    ''' <summary>
    ''' Its Value is the backing store for LocalHostId. It is seeded from the license manager in the
    ''' constructor and refreshed when the manager reports a HostId change.
    ''' </summary>
    Private WithEvents _copyHostIdToClipboard As New CopyToClipboardCommand("Security.Commands.Copy")
    Private WithEvents _browseForLicenseFile As BrowseForLicenseFileDirectoryCommand

    Private _activateCommand As ActivateLicenseCommand
    Private _releaseCommand As ReleaseLicenseCommand
    Private _roamCommand As RoamCommand
    Private _openLicenseDirectoryToExplorerCommand As New OpenLicenseDirectoryToExplorerCommand(Me)
    Private _exception As SecurityException
    Private WithEvents _licenseManager As ILicenseManager
    Private _activationServerUrl As String
    Private _licenseFileDirectoryName As String
    Private _licenseManagerHostId As String
    Private _message As String
    Private _licenseIsValidMessage As String
    Private WithEvents _license As ILicense
    Private _licenseManagerPort As Integer
    Private _licenseManagerUrl As String
    Private _source As LicenseSource
    Private _isActivated As Boolean = False
    ''' <summary>
    ''' Set while a checkout runs. BeginCheckout refuses to start another while it is set,
    ''' CheckoutLicense clears it when finished, and Dispose aborts and joins it.
    ''' </summary>
    Private _checkoutThread As System.Threading.Thread

    ''' <summary>
    ''' Both arguments are required. The commands are created before UpdateState because
    ''' UpdateRoamingCommandState sets the roam command and UpdateMessage reads the license.
    ''' </summary>
    Public Sub New(ByVal licenseManager As ILicenseManager, ByVal license As ILicense)
        MyBase.New()
        If licenseManager Is Nothing Then Throw New ArgumentNullException("licenseManager")
        If license Is Nothing Then Throw New ArgumentNullException("license")
        _license = license
        _licenseManager = licenseManager
        _activateCommand = New ActivateLicenseCommand(Me)
        _releaseCommand = New ReleaseLicenseCommand(Me)
        _roamCommand = New RoamCommand(Me)
        _browseForLicenseFile = New BrowseForLicenseFileDirectoryCommand(Me)
        _copyHostIdToClipboard.Value = _licenseManager.HostId
        UpdateState()

        ' NetworkChange is a shared event, so this handler keeps the presenter referenced until
        ' Dispose removes it.
        AddHandler NetworkChange.NetworkAddressChanged, AddressOf NetWorkAvailabilityChangedHandler

    End Sub

    Public ReadOnly Property CopyHostIdToClipboard As ICommandPresenter Implements IActivationManagerPresenter.CopyHostIdToClipboard
        Get
            Return _copyHostIdToClipboard
        End Get
    End Property

    Public ReadOnly Property BrowseForLicenseFileDirectory As ICommandPresenter Implements IActivationManagerPresenter.BrowseForLicenseFileDirectory
        Get
            Return _browseForLicenseFile
        End Get
    End Property

    Public ReadOnly Property ActivateLicense As ICommandPresenter Implements IActivationManagerPresenter.ActivateLicense
        Get
            Return _activateCommand
        End Get
    End Property

    Public ReadOnly Property ReleaseLicense As ICommandPresenter Implements IActivationManagerPresenter.ReleaseLicense
        Get
            Return _releaseCommand
        End Get
    End Property

    Public ReadOnly Property BorrowRoamingLicense As ICommandPresenter Implements IActivationManagerPresenter.BorrowRoamingLicense
        Get
            Return _roamCommand
        End Get
    End Property

    Public ReadOnly Property OpenLicenseDirectoryToExplorer As ICommandPresenter Implements IActivationManagerPresenter.OpenLicenseDirectoryToExplorer
        Get
            Return _openLicenseDirectoryToExplorerCommand
        End Get
    End Property

    Public Property Exception As SecurityException Implements IActivationManagerPresenter.Exception
        Get
            Return _exception
        End Get
        Set(ByVal value As SecurityException)
            _exception = value
        End Set
    End Property

    ''' <summary>
    ''' Target of WriteFloatingLicenseFile. For example, directory D and product name P give "D\P
    ''' Floating.lic".
    ''' </summary>
    Private ReadOnly Property FloatingLicenseFileName As String
        Get
            Return String.Format("{0}\{1} Floating.lic", LicenseFileDirectoryName, _license.ProductName)
        End Get
    End Property

    Private ReadOnly Property RefreshLicenseFileName As String
        Get
            Return String.Format("{0}\{1}.lic", LicenseFileDirectoryName, _license.ProductName)
        End Get
    End Property

    Public ReadOnly Property LicenseManager As ILicenseManager Implements IActivationManagerPresenter.LicenseManager
        Get
            Return _licenseManager
        End Get
    End Property

    ''' <summary>
    ''' Stored on the activate command, not in this class. The setter upper-cases before comparing,
    ''' so "ab12" after "AB12" changes nothing and raises no notification.
    ''' </summary>
    Public Property ActivationCode As String Implements IActivationManagerPresenter.ActivationCode
        Get
            Return _activateCommand.ActivationCode
        End Get
        Set(ByVal value As String)
            If value IsNot Nothing Then
                value = value.ToUpper
            End If
            If Not String.Equals(_activateCommand.ActivationCode, value) Then
                _activateCommand.ActivationCode = value
                OnPropertyChanged(New PropertyChangedEventArgs("ActivationCode"))
            End If
        End Set
    End Property

    Public Property ActivationServerUrl As String Implements IActivationManagerPresenter.ActivationServerUrl
        Get
            Return _activationServerUrl
        End Get
        Set(ByVal value As String)
            If Not String.Equals(_activationServerUrl, value) Then
                _activationServerUrl = value
                OnPropertyChanged(New PropertyChangedEventArgs("ActivationServerUrl"))
            End If
        End Set
    End Property

    Public Property LicenseFileDirectoryName As String Implements IActivationManagerPresenter.LicenseFileDirectoryName
        Get
            Return _licenseFileDirectoryName
        End Get
        Set(ByVal value As String)
            ' A new directory re-evaluates IsActivated, because activation is judged by the .lic
            ' files present there.
            If Not String.Equals(_licenseFileDirectoryName, value) Then
                _licenseFileDirectoryName = value
                OnPropertyChanged(New PropertyChangedEventArgs("LicenseFileDirectoryName"))
                UpdateIsActivated()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Backed by the copy command's Value, so the clipboard command copies exactly the id that is
    ''' shown.
    ''' </summary>
    Public Property LocalHostId As String Implements IActivationManagerPresenter.LocalHostId
        Get
            Return _copyHostIdToClipboard.Value
        End Get
        Set(ByVal value As String)
            If Not String.Equals(_copyHostIdToClipboard.Value, value) Then
                _copyHostIdToClipboard.Value = value
                OnPropertyChanged(New PropertyChangedEventArgs("LocalHostId"))
            End If
        End Set
    End Property

    Public Property LicenseManagerHostId As String Implements IActivationManagerPresenter.LicenseManagerHostId
        Get
            Return _licenseManagerHostId
        End Get
        Set(ByVal value As String)
            If Not String.Equals(_licenseManagerHostId, value) Then
                _licenseManagerHostId = value
                OnPropertyChanged(New PropertyChangedEventArgs("LicenseManagerHostId"))
            End If
        End Set
    End Property

    Public Property Message As String Implements IActivationManagerPresenter.Message
        Get
            Return _message
        End Get
        Set(ByVal value As String)
            If Not String.Equals(_message, value) Then
                _message = value
                OnPropertyChanged(New PropertyChangedEventArgs("Message"))
            End If
        End Set
    End Property

    Public Property LicenseIsValidMessage As String Implements IActivationManagerPresenter.LicenseIsValidMessage
        Get
            Return _licenseIsValidMessage
        End Get
        Set(ByVal value As String)
            If Not String.Equals(_licenseIsValidMessage, value) Then
                _licenseIsValidMessage = value
                OnPropertyChanged(New PropertyChangedEventArgs("LicenseIsValidMessage"))
            End If
        End Set
    End Property

    Public ReadOnly Property License As ILicense Implements IActivationManagerPresenter.License
        Get
            Return _license
        End Get
    End Property

    Public Property LicenseManagerPort As Integer Implements IActivationManagerPresenter.LicenseManagerPort
        Get
            Return _licenseManagerPort

        End Get
        Set(ByVal value As Integer)
            If _licenseManagerPort <> value Then
                _licenseManagerPort = value
                OnPropertyChanged(New PropertyChangedEventArgs("LicenseManagerPort"))
            End If
        End Set
    End Property

    Public Property LicenseManagerUrl As String Implements IActivationManagerPresenter.LicenseManagerUrl
        Get
            Return _licenseManagerUrl
        End Get
        Set(ByVal value As String)
            If Not String.Equals(_licenseManagerUrl, value) Then
                _licenseManagerUrl = value
                OnPropertyChanged(New PropertyChangedEventArgs("LicenseManagerUrl"))
            End If
        End Set
    End Property

    Public Property Source As LicenseSource Implements IActivationManagerPresenter.Source
        Get
            Return _source
        End Get
        Set(ByVal value As LicenseSource)
            ' Besides storing the value, a change selects the ActivateLicenseMode path. Local and
            ' Internet both choose ActivateUsingInternetConnection, and Floating chooses
            ' ConnectToNetworkLicenseManager. Any other value is only stored and announced.
            If _source <> value Then
                _source = value
                Select Case value
                    Case LicenseSource.Local
                        ActivateLicenseMode.ActivateUsingInternetConnection()
                    Case LicenseSource.Internet
                        ActivateLicenseMode.ActivateUsingInternetConnection()
                    Case LicenseSource.Floating
                        ActivateLicenseMode.ConnectToNetworkLicenseManager()
                End Select
                OnPropertyChanged(New PropertyChangedEventArgs("Source"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Resolved from the current Unity container on every access rather than cached.
    ''' </summary>
    Friend ReadOnly Property TranslationProvider As ITranslationProvider
        Get
            Dim translator As ITranslationProvider = Nothing
            translator = EnterpriseLibrary.Unity.CurrentContainer.Resolve(Of ITranslationProvider)()
            Return translator
        End Get
    End Property

    Public ReadOnly Property LicensedVersion As String Implements IActivationManagerPresenter.LicensedVersion
        Get
            ' Two-field ToString form, which for a System.Version gives major.minor (6.2.1 becomes
            ' "6.2"). An empty string is returned when there is no licensed version.
            If _license Is Nothing OrElse _license.LicensedVersion Is Nothing Then Return String.Empty
            Return _license.LicensedVersion.ToString(2)
        End Get
    End Property

    Public ReadOnly Property RequestedVersion As String Implements IActivationManagerPresenter.RequestedVersion
        Get
            Return License.RequestedVersion.ToString(2)
        End Get
    End Property

    Public ReadOnly Property ExpirationDate As String Implements IActivationManagerPresenter.ExpirationDate
        Get
            ' Returns Nothing when the license has no expiration date; otherwise the time part is
            ' dropped and the current culture's short date pattern "d" is applied.
            If License.ExpirationDate.HasValue() Then
                Return License.ExpirationDate.Value.Date.ToString("d", CultureInfo.CurrentCulture)
            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property LicenseType As String Implements IActivationManagerPresenter.LicenseType
        Get
            ' Builds a key per license type from its string form, for example a type named T looks
            ' up Security.LicenseTypes.T.
            Dim okey = String.Format("Security.LicenseTypes.{0}", License.LicenseType)
            Return TranslationProvider.Translate(okey)
        End Get
    End Property

    ''' <summary>
    ''' The setter is private, so only UpdateIsActivated changes this flag.
    ''' </summary>
    Public Property IsActivated As Boolean Implements IActivationManagerPresenter.IsActivated
        Get
            Return _isActivated
        End Get
        Private Set(ByVal value As Boolean)
            If value <> _isActivated Then
                _isActivated = value
                OnPropertyChanged(New PropertyChangedEventArgs("IsActivated"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Counts files directly in the directory whose extension is .lic in any case. IsActivated is
    ''' True only for more than one such file, so a missing directory or zero or one file gives
    ''' False. For example, P.lic plus roam.lic counts 2 and is activated.
    ''' </summary>
    Friend Sub UpdateIsActivated()
        Dim licenseFileNames As List(Of String) = Nothing
        If Directory.Exists(LicenseFileDirectoryName) Then
            Dim fileNames = Directory.GetFiles(LicenseFileDirectoryName)
            Dim results = fileNames.Where(Function(s) s.EndsWith(".lic", StringComparison.InvariantCultureIgnoreCase)).[Select](Function(s) s)
            If results IsNot Nothing Then
                licenseFileNames = results.ToList
            End If
        End If
        If licenseFileNames IsNot Nothing AndAlso licenseFileNames.Count > 1 Then
            IsActivated = True
        Else
            IsActivated = False
        End If
    End Sub

    ''' <summary>
    ''' Any manager property change re-evaluates activation. A HostId change also copies the new id
    ''' into LocalHostId and re-raises the manager's event args from this presenter.
    ''' </summary>
    Private Sub _licenseManager_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles _licenseManager.PropertyChanged
        UpdateIsActivated()
        Select Case e.PropertyName
            Case "HostId"
                LocalHostId = _licenseManager.HostId
                OnPropertyChanged(e)
        End Select
    End Sub

    ''' <summary>
    ''' Deletes every top-level .lic file except roam.lic, then recomputes IsActivated. A missing
    ''' directory only recomputes.
    ''' </summary>
    Friend Sub DeleteLicenseFiles()
        Dim licenseDirectory As New DirectoryInfo(LicenseFileDirectoryName)
        If licenseDirectory.Exists Then
            Dim licenseFiles As FileInfo() = licenseDirectory.GetFiles("*.lic", SearchOption.TopDirectoryOnly)
            Dim fileInfo As FileInfo
            For Each fileInfo In licenseFiles
                If fileInfo.Name <> "roam.lic" Then
                    fileInfo.Delete()
                End If
            Next
        End If
        UpdateIsActivated()
    End Sub

    ''' <summary>
    ''' Creates or overwrites the floating file with a HOST line and an ISV line. For example, URL
    ''' srv and port 5000 give "HOST srv any 5000". UpdateIsActivated runs after the Using block, so
    ''' the file is closed before it is counted.
    ''' </summary>
    Friend Sub WriteFloatingLicenseFile()
        Using floatingLicenseFileStream As New StreamWriter(FloatingLicenseFileName)
            floatingLicenseFileStream.WriteLine("HOST {0} any {1}", LicenseManagerUrl, LicenseManagerPort)
            floatingLicenseFileStream.WriteLine("ISV garneria")
            floatingLicenseFileStream.Close()
        End Using
        UpdateIsActivated()
    End Sub

    ''' <summary>
    ''' Shows the first security result when there is one, otherwise the event's own message, and
    ''' marks the event handled.
    ''' </summary>
    Private Sub _license_RequestActivating(ByVal sender As Object, ByVal e As RequestActivatingLicenseEventArgs) Handles _license.RequestActivating
        UpdateIsActivated()
        If e.Results IsNot Nothing AndAlso e.Results.Count > 0 Then
            TranslateSecurityResult(e.Results.First)
        Else
            UpdateMessage(e.Message)
        End If
        e.Handled = True
    End Sub

    ''' <summary>
    ''' The empty message lets UpdateMessage rebuild the valid or invalid text for the license's new
    ''' state.
    ''' </summary>
    Private Sub _license_IsValidChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _license.IsValidChanged
        UpdateMessage(String.Empty)
        UpdateIsActivated()
    End Sub

    ''' <summary>
    ''' For an invalid license the given text stays as Message. For a valid one it is replaced by a
    ''' translated line with the licensed and requested versions, plus an expiry line when the
    ''' license is not permanent. LicenseIsValidMessage always receives the translated true or false
    ''' text.
    ''' </summary>
    Friend Sub UpdateMessage(ByVal message As String)
        Me.Message = message
        If Me._license.IsValid Then
            Me.LicenseIsValidMessage = Me.TranslationProvider.Translate(ActivationManagerPresenter.licenseIsValidTrueValuePath)
            Dim builder As New StringBuilder
            builder.AppendLine(String.Format(Me.TranslationProvider.Translate(ActivationManagerPresenter.licensedVersionMessagePath), Me.LicensedVersion, Me.RequestedVersion))
            If Not Me.License.IsPermanent Then
                ' Me.License.ExpirationDate is the license's nullable value, not this presenter's
                ' formatted ExpirationDate string.
                builder.AppendLine(String.Format(Me.TranslationProvider.Translate(ActivationManagerPresenter.licenseExpiresMessagePath), Me.License.ExpirationDate))
            End If
            Me.Message = builder.ToString
        Else
            Me.LicenseIsValidMessage = Me.TranslationProvider.Translate(ActivationManagerPresenter.licenseIsValidFalseValuePath)
        End If
    End Sub

    ''' <summary>
    ''' Initial sync run from the constructor: message texts, activation flag and roam availability.
    ''' </summary>
    Private Sub UpdateState()
        UpdateMessage(String.Empty)
        UpdateIsActivated()
        UpdateRoamingCommandState()
    End Sub

    ''' <summary>
    ''' A Nothing result only refreshes the default text. Otherwise a status named X looks up
    ''' Security.SecurityResults.X. An empty translation falls back to the result's message plus the
    ''' status name. With a valid license, UpdateMessage replaces either text with the version
    ''' summary.
    ''' </summary>
    Friend Sub TranslateSecurityResult(ByVal result As SecurityResult)
        If result Is Nothing Then
            UpdateMessage(String.Empty)
            Exit Sub
        End If

        Dim completePath As String = ActivationManagerPresenter.securityResultTranslationPath & "." & result.Status.ToString
        Dim msg As String = Me.TranslationProvider.Translate(completePath)
        If Not String.IsNullOrEmpty(msg) Then
            UpdateMessage(msg)
        Else
            UpdateMessage(result.Message & vbNewLine & "Error code: " & result.Status.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Does nothing while a checkout thread exists. Before starting the worker it marks activate as
    ''' busy and disables roam, browse, copy and open-directory. CheckoutLicense restores activate,
    ''' roam, copy and open-directory at its end.
    ''' </summary>
    Friend Sub BeginCheckout()
        If _checkoutThread Is Nothing Then
            _activateCommand.IsExecuting = True
            _roamCommand.CanExecute = False
            _browseForLicenseFile.CanExecute = False
            _copyHostIdToClipboard.CanExecute = False
            _openLicenseDirectoryToExplorerCommand.CanExecute = False
            _checkoutThread = New Threading.Thread(AddressOf CheckoutLicense)
            _checkoutThread.Start()
        End If
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. A currently valid license is checked in first so that the
    ''' checkout at the end starts from a released state.
    ''' </summary>
    Private Sub CheckoutLicense()
        Try
            If _license.IsValid Then
                _license.Checkin()
            End If

            ' The first initialization makes activation use the current directory and activation
            ' server URL.
            LicenseManager.Initialize(LicenseFileDirectoryName, ActivationServerUrl)

            UpdateMessage(TranslationProvider.Translate(checkingOutLicensePath))

            ' Internet activates with the entered code, and Floating writes the host file so the
            ' manager can find the network server.
            Select Case Source
                Case LicenseSource.Internet
                    _license.Activate(ActivationCode)
                Case LicenseSource.Floating
                    WriteFloatingLicenseFile()
                Case LicenseSource.Local
                    'do nothing we already have an activated refresh file in the local license directory
            End Select

            '' We should reinitialize because if the user activated a roam license
            '' We will currently be pointing at a borrowed license manager.
            '' So reset to the primary license manager location (maybe self, maybe remote)
            LicenseManager.Initialize(LicenseFileDirectoryName, ActivationServerUrl)

            _license.Checkout()

        Catch ex As ActivationFailedException

            ' Activation failure: the result is shown first. Release and file deletion run only
            ' together, because DeleteLicenseFiles is skipped when Release throws
            ' ReleaseFailedException.
            TranslateSecurityResult(ex.Result)

            Try
                'Attempt to release the license as it may be a SolidWorks
                'Professional 2007 license which is not recognised
                'and cleanup the associated license file.
                License.Release()
                DeleteLicenseFiles()
            Catch exc As ReleaseFailedException
                'We couldn't release the license so leave the file(s) alone
                'This condition will lead to a situation where the message
                'indicates that we failed to activate the license but 
                'release yet the license file(s) remains intact. 
                'A scenario such as this will require administrative intervention.
            End Try

        Catch ex As CheckoutFailedException
            ' A checkout failure keeps the license files and only refreshes the message and
            ' activation flag.
            TranslateSecurityResult(ex.Result)
            UpdateIsActivated()
        End Try
        ' Reached after success and after either caught failure type, so the commands become
        ' usable again and BeginCheckout can start a new thread.
        _checkoutThread = Nothing
        _activateCommand.IsExecuting = False
        _roamCommand.UpdateState()
        _copyHostIdToClipboard.CanExecute = True
        _openLicenseDirectoryToExplorerCommand.CanExecute = True
    End Sub

    ''' <summary>
    ''' Re-raises each license property change under the same name so bindings to pass-through
    ''' properties such as LicensedVersion refresh.
    ''' </summary>
    Private Sub _license_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles _license.PropertyChanged
        OnPropertyChanged(New PropertyChangedEventArgs(e.PropertyName))
        UpdateIsActivated()
    End Sub

    ''' <summary>
    ''' The roam command is enabled exactly when AvailableNetworksFound reports a usable interface.
    ''' </summary>
    Private Sub UpdateRoamingCommandState()
        If AvailableNetworksFound() Then
            _roamCommand.CanExecute = True
        Else
            _roamCommand.CanExecute = False
        End If
    End Sub

    ''' <summary>
    ''' NetworkChange raises this on a system thread whenever any network address changes.
    ''' </summary>
    Private Sub NetWorkAvailabilityChangedHandler(ByVal sender As Object, ByVal e As EventArgs)
        UpdateRoamingCommandState()
    End Sub

    ''' <summary>
    ''' True when at least one interface is up, is neither tunnel nor loopback, and has both
    ''' received and sent IPv4 bytes. Every interface is examined; the loop never stops early.
    ''' </summary>
    Friend Function AvailableNetworksFound() As Boolean
        Dim interfaces As NetworkInterface() = NetworkInterface.GetAllNetworkInterfaces()
        Dim networksFound As Boolean = False
        Dim inter As NetworkInterface
        For Each inter In interfaces
            If inter.OperationalStatus = OperationalStatus.Up _
             AndAlso inter.NetworkInterfaceType <> NetworkInterfaceType.Tunnel _
             And inter.NetworkInterfaceType <> NetworkInterfaceType.Loopback Then
                Dim statistics As IPv4InterfaceStatistics = inter.GetIPv4Statistics()
                If statistics.BytesReceived > 0 And statistics.BytesSent > 0 Then
                    networksFound = True
                End If
            End If
        Next

        Return networksFound
    End Function

    ''' <summary>
    ''' Base disposal runs first. Then the shared network handler is removed, and a running checkout
    ''' is aborted and waited for before the field is cleared.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        RemoveHandler NetworkChange.NetworkAddressChanged, AddressOf NetWorkAvailabilityChangedHandler
        If _checkoutThread IsNot Nothing Then
            _checkoutThread.Abort()
            _checkoutThread.Join()
            _checkoutThread = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The copy command's Executing event is forwarded to ActivateLicenseMode.CopyToClipboard.
    ''' </summary>
    Private Sub _copyHostIdToClipboard_Executing(ByVal sender As Object, ByVal e As System.EventArgs) Handles _copyHostIdToClipboard.Executing
        ActivateLicenseMode.CopyToClipboard()
    End Sub

End Class

End Namespace
