Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Net.NetworkInformation
Imports System.Text
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security

Namespace SolbeLia.Library.Application

    ''' <summary>
    ''' Presenter behind the activation screen of one licensed application. It wraps the licence
    ''' manager and licence, exposes the screen's commands, and runs checkout on a worker thread.
    ''' Activation and release at the activation server go through the activation client.
    ''' </summary>
    Public Class ActivationManagerPresenter
        Inherits PresenterBase
        Implements IActivationManagerPresenter

        Private Const securityResultTranslationPath As String = "Security.SecurityResults"
        Private Const licenseIsValidTrueValuePath As String = "Security.General.LicenseIsValidTrueValue"
        Private Const licenseIsValidFalseValuePath As String = "Security.General.LicenseIsValidFalseValue"
        Private Const checkingOutLicensePath As String = "Security.General.CheckingOutLicense"
        Private Const licensedVersionMessagePath As String = "Security.General.LicensedVersionMessage"
        Private Const licenseExpiresMessagePath As String = "Security.General.LicenseExpiresMessage"

        Private ReadOnly _application As IApplication
        Private ReadOnly _licensedApplicationName As String
        Private ReadOnly _copyHostIdToClipboard As CopyToClipboardCommand
        Private ReadOnly _browseForLicenseFile As BrowseForLicenseFileDirectoryCommand
        Private ReadOnly _activateCommand As ActivateLicenseCommand
        Private ReadOnly _releaseCommand As ReleaseLicenseCommand
        Private ReadOnly _roamCommand As RoamCommand
        Private ReadOnly _openLicenseDirectoryToExplorerCommand As OpenLicenseDirectoryToExplorerCommand
        Private ReadOnly _portConfigurationTest As PortConfigurationTestViewPresenter
        Private _exception As SecurityException
        Private WithEvents _licenseManager As ILicenseManager
        Private WithEvents _license As ILicense
        Private _activationServerUri As Uri
        Private _licenseFileDirectoryName As String
        Private _licenseManagerHostId As String
        Private _licenseManagerHostName As String
        Private _licenseManagerPort As Integer
        Private _message As String
        Private _licenseIsValidMessage As String
        Private _source As LicenseSource
        Private _isActivated As Boolean
        Private _checkoutThread As Threading.Thread

        Public Sub New(application As IApplication, licensedApplicationName As String)
            MyBase.New(application)
            If application Is Nothing Then Throw New ArgumentNullException(NameOf(application))
            _application = application
            _licensedApplicationName = licensedApplicationName
            _license = If(application.GetLicenseFor(licensedApplicationName), application.License)
            _licenseManager = application.LicenseManager
            _copyHostIdToClipboard = New CopyToClipboardCommand(application, "Security.Commands.Copy")
            _activateCommand = New ActivateLicenseCommand(Me)
            _releaseCommand = New ReleaseLicenseCommand(Me)
            _roamCommand = New RoamCommand(Me)
            _browseForLicenseFile = New BrowseForLicenseFileDirectoryCommand(Me)
            _openLicenseDirectoryToExplorerCommand = New OpenLicenseDirectoryToExplorerCommand(Me)
            _portConfigurationTest = New PortConfigurationTestViewPresenter(application)
            If _licenseManager IsNot Nothing Then _copyHostIdToClipboard.Value = _licenseManager.HostId
            AddHandler NetworkChange.NetworkAddressChanged, AddressOf NetworkAddressChanged
        End Sub

#Region "Properties"

        Public ReadOnly Property Application As IApplication
            Get
                Return _application
            End Get
        End Property

        Public ReadOnly Property LicensedApplicationName As String
            Get
                Return _licensedApplicationName
            End Get
        End Property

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

        Public ReadOnly Property PortConfigurationTest As PortConfigurationTestViewPresenter
            Get
                Return _portConfigurationTest
            End Get
        End Property

        Public Property Exception As SecurityException
            Get
                Return _exception
            End Get
            Set(value As SecurityException)
                _exception = value
            End Set
        End Property

        Public ReadOnly Property LicenseManager As ILicenseManager
            Get
                Return _licenseManager
            End Get
        End Property

        Public ReadOnly Property License As ILicense Implements IActivationManagerPresenter.License
            Get
                Return _license
            End Get
        End Property

        Public Property ActivationCode As String Implements IActivationManagerPresenter.ActivationCode
            Get
                Return _activateCommand.ActivationCode
            End Get
            Set(value As String)
                If value IsNot Nothing Then value = value.ToUpper
                If Not String.Equals(_activateCommand.ActivationCode, value) Then
                    _activateCommand.ActivationCode = value
                    OnPropertyChanged(New PropertyChangedEventArgs("ActivationCode"))
                End If
            End Set
        End Property

        Public Property ActivationServerUri As Uri Implements IActivationManagerPresenter.ActivationServerUri
            Get
                Return _activationServerUri
            End Get
            Set(value As Uri)
                If Not Equals(_activationServerUri, value) Then
                    _activationServerUri = value
                    OnPropertyChanged(New PropertyChangedEventArgs("ActivationServerUri"))
                End If
            End Set
        End Property

        Public Property LicenseFileDirectoryName As String Implements IActivationManagerPresenter.LicenseFileDirectoryName
            Get
                Return _licenseFileDirectoryName
            End Get
            Set(value As String)
                If Not String.Equals(_licenseFileDirectoryName, value) Then
                    _licenseFileDirectoryName = value
                    OnPropertyChanged(New PropertyChangedEventArgs("LicenseFileDirectoryName"))
                    UpdateIsActivated()
                End If
            End Set
        End Property

        Public Property LocalHostId As String Implements IActivationManagerPresenter.LocalHostId
            Get
                Return _copyHostIdToClipboard.Value
            End Get
            Set(value As String)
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
            Set(value As String)
                If Not String.Equals(_licenseManagerHostId, value) Then
                    _licenseManagerHostId = value
                    OnPropertyChanged(New PropertyChangedEventArgs("LicenseManagerHostId"))
                End If
            End Set
        End Property

        Public Property LicenseManagerHostName As String Implements IActivationManagerPresenter.LicenseManagerHostName
            Get
                Return _licenseManagerHostName
            End Get
            Set(value As String)
                If Not String.Equals(_licenseManagerHostName, value) Then
                    _licenseManagerHostName = value
                    OnPropertyChanged(New PropertyChangedEventArgs("LicenseManagerUrl"))
                End If
            End Set
        End Property

        Public Property LicenseManagerPort As Integer Implements IActivationManagerPresenter.LicenseManagerPort
            Get
                Return _licenseManagerPort
            End Get
            Set(value As Integer)
                If _licenseManagerPort <> value Then
                    _licenseManagerPort = value
                    OnPropertyChanged(New PropertyChangedEventArgs("LicenseManagerPort"))
                End If
            End Set
        End Property

        Public Property Message As String Implements IActivationManagerPresenter.Message
            Get
                Return _message
            End Get
            Set(value As String)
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
            Set(value As String)
                If Not String.Equals(_licenseIsValidMessage, value) Then
                    _licenseIsValidMessage = value
                    OnPropertyChanged(New PropertyChangedEventArgs("LicenseIsValidMessage"))
                End If
            End Set
        End Property

        Public Property Source As LicenseSource Implements IActivationManagerPresenter.Source
            Get
                Return _source
            End Get
            Set(value As LicenseSource)
                If _source <> value Then
                    _source = value
                    OnPropertyChanged(New PropertyChangedEventArgs("Source"))
                End If
            End Set
        End Property

        Friend ReadOnly Property TranslationProvider As ITranslationProvider
            Get
                Return _application.GetService(Of ITranslationProvider)()
            End Get
        End Property

        Private Function Translate(path As String) As String
            Dim translator = TranslationProvider
            If translator Is Nothing Then Return path
            Return translator.Translate(path)
        End Function

        Public ReadOnly Property LicensedVersion As String Implements IActivationManagerPresenter.LicensedVersion
            Get
                If _license Is Nothing OrElse _license.LicensedVersion Is Nothing Then Return String.Empty
                Return _license.LicensedVersion.ToString(2)
            End Get
        End Property

        Public ReadOnly Property RequestedVersion As String Implements IActivationManagerPresenter.RequestedVersion
            Get
                If _license Is Nothing OrElse _license.RequestedVersion Is Nothing Then Return String.Empty
                Return _license.RequestedVersion.ToString(2)
            End Get
        End Property

        Public ReadOnly Property ExpirationDate As String Implements IActivationManagerPresenter.ExpirationDate
            Get
                If _license IsNot Nothing AndAlso _license.ExpirationDate.HasValue Then
                    Return _license.ExpirationDate.Value.Date.ToString("d", CultureInfo.CurrentCulture)
                End If
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property LicenseType As String Implements IActivationManagerPresenter.LicenseType
            Get
                If _license Is Nothing Then Return String.Empty
                Return Translate(String.Format("Security.LicenseTypes.{0}", _license.LicenseType))
            End Get
        End Property

        Public Property IsActivated As Boolean
            Get
                Return _isActivated
            End Get
            Private Set(value As Boolean)
                If value <> _isActivated Then
                    _isActivated = value
                    OnPropertyChanged(New PropertyChangedEventArgs("IsActivated"))
                End If
            End Set
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' True when the licence directory holds a .lic file.
        ''' </summary>
        Friend Sub UpdateIsActivated()
            IsActivated = Not String.IsNullOrEmpty(LicenseFileDirectoryName) AndAlso
                Directory.Exists(LicenseFileDirectoryName) AndAlso
                Directory.GetFiles(LicenseFileDirectoryName, "*.lic").Length > 0
        End Sub

        Public Sub UpdateState()
            UpdateMessage(String.Empty)
            UpdateIsActivated()
            _roamCommand.CanExecute = AvailableNetworksFound()
        End Sub

        ''' <summary>
        ''' Shows the message; while the licence is valid, its version and expiry replace it.
        ''' </summary>
        Friend Sub UpdateMessage(message As String)
            Me.Message = message
            If _license IsNot Nothing AndAlso _license.IsValid Then
                LicenseIsValidMessage = Translate(licenseIsValidTrueValuePath)
                Dim builder As New StringBuilder
                builder.AppendLine(String.Format(Translate(licensedVersionMessagePath), LicensedVersion, RequestedVersion))
                If Not _license.IsPermanent Then
                    builder.AppendLine(String.Format(Translate(licenseExpiresMessagePath), _license.ExpirationDate))
                End If
                Me.Message = builder.ToString
            Else
                LicenseIsValidMessage = Translate(licenseIsValidFalseValuePath)
            End If
        End Sub

        Friend Sub TranslateSecurityResult(result As SecurityResult)
            If result Is Nothing Then
                UpdateMessage(String.Empty)
                Return
            End If
            Dim path = securityResultTranslationPath & "." & result.Status.ToString
            Dim text = Translate(path)
            If Not String.IsNullOrEmpty(text) AndAlso text <> path Then
                UpdateMessage(text)
            Else
                UpdateMessage(result.Message & vbNewLine & "Error code: " & result.Status.ToString)
            End If
        End Sub

        ''' <summary>
        ''' Deletes every .lic file of the licence directory except roam.lic.
        ''' </summary>
        Friend Sub DeleteLicenseFiles()
            Dim licenseDirectory As New DirectoryInfo(LicenseFileDirectoryName)
            If licenseDirectory.Exists Then
                For Each file In licenseDirectory.GetFiles("*.lic", SearchOption.TopDirectoryOnly)
                    If file.Name <> "roam.lic" Then file.Delete()
                Next
            End If
            UpdateIsActivated()
        End Sub

        Friend Sub WriteFloatingLicenseFile()
            Dim fileName = Path.Combine(LicenseFileDirectoryName, String.Format("{0} Floating.lic", _license.ProductName))
            Using writer As New StreamWriter(fileName)
                writer.WriteLine("HOST {0} any {1}", LicenseManagerHostName, LicenseManagerPort)
                writer.WriteLine("ISV garneria")
            End Using
            UpdateIsActivated()
        End Sub

        ''' <summary>
        ''' The activation context of the licensed application, with the values shown here.
        ''' </summary>
        Private Function CreateActivationContext() As ActivationContext
            Dim context = _application.CreateActivationContext(_licensedApplicationName)
            context.ActivationKey = ActivationCode
            context.Workstation.LicenseDirectory = LicenseFileDirectoryName
            context.ActivationServer.BaseAddress = ActivationServerUri
            Return context
        End Function

        ''' <summary>
        ''' Ignored while a checkout runs. The commands that could change what it uses are
        ''' disabled until it ends.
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
        ''' Activates at the activation server or points at the licence manager, as the source
        ''' says, then checks the licence out.
        ''' </summary>
        Private Sub CheckoutLicense()
            Try
                If _license.IsValid Then _license.Checkin()
                UpdateMessage(Translate(checkingOutLicensePath))
                Select Case Source
                    Case LicenseSource.ActivationServer
                        Dim controller As New ActivationController(_application.ActivationSettings, CreateActivationContext())
                        controller.Activate()
                    Case LicenseSource.LicenseManager
                        WriteFloatingLicenseFile()
                    Case LicenseSource.LicenseFile
                End Select
                If _licenseManager IsNot Nothing Then _licenseManager.Initialize(LicenseFileDirectoryName, ActivationServerUri)
                _license.Checkout()
            Catch ex As ActivationFailedException
                TranslateSecurityResult(ex.Result)
                Try
                    _license.Release()
                    DeleteLicenseFiles()
                Catch exc As ReleaseFailedException
                End Try
            Catch ex As CheckoutFailedException
                TranslateSecurityResult(ex.Result)
            Catch ex As LicenseActivationFailedException
                UpdateMessage(ex.Message)
            Catch ex As ActivationException
                UpdateMessage(ex.Message)
            Finally
                _checkoutThread = Nothing
                _activateCommand.IsExecuting = False
                _roamCommand.UpdateState()
                _browseForLicenseFile.CanExecute = True
                _copyHostIdToClipboard.CanExecute = True
                _openLicenseDirectoryToExplorerCommand.CanExecute = True
                UpdateIsActivated()
            End Try
        End Sub

        ''' <summary>
        ''' Releases the licence at the activation server; False, with the reason shown, when the
        ''' server does not release it.
        ''' </summary>
        Friend Function DoReleaseLicense() As Boolean
            Try
                Dim controller As New ActivationController(_application.ActivationSettings, CreateActivationContext())
                controller.Release()
                Return True
            Catch ex As LicenseActivationFailedException
                UpdateMessage(ex.Message)
                Return False
            End Try
        End Function

        Private Sub _license_IsValidChanged(sender As Object, e As EventArgs) Handles _license.IsValidChanged
            UpdateMessage(String.Empty)
            UpdateIsActivated()
        End Sub

        Private Sub _license_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _license.PropertyChanged
            OnPropertyChanged(New PropertyChangedEventArgs(e.PropertyName))
            UpdateIsActivated()
        End Sub

        Private Sub _licenseManager_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _licenseManager.PropertyChanged
            UpdateIsActivated()
            If e.PropertyName = "HostId" Then
                LocalHostId = _licenseManager.HostId
                OnPropertyChanged(e)
            End If
        End Sub

        Private Sub NetworkAddressChanged(sender As Object, e As EventArgs)
            _roamCommand.CanExecute = AvailableNetworksFound()
        End Sub

        Friend Function AvailableNetworksFound() As Boolean
            For Each adapter In NetworkInterface.GetAllNetworkInterfaces()
                If adapter.OperationalStatus = OperationalStatus.Up AndAlso
                    adapter.NetworkInterfaceType <> NetworkInterfaceType.Tunnel AndAlso
                    adapter.NetworkInterfaceType <> NetworkInterfaceType.Loopback Then
                    Dim statistics = adapter.GetIPv4Statistics()
                    If statistics.BytesReceived > 0 AndAlso statistics.BytesSent > 0 Then Return True
                End If
            Next
            Return False
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
            RemoveHandler NetworkChange.NetworkAddressChanged, AddressOf NetworkAddressChanged
            If _checkoutThread IsNot Nothing Then
                _checkoutThread.Join()
                _checkoutThread = Nothing
            End If
        End Sub

#End Region

    End Class

End Namespace
