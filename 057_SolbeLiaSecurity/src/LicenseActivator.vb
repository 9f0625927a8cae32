' Wraps two licensing back ends in one WPF dependency object for binding: _license activates and
' releases by activation key, while the shared _rlmLicense wrapper handles floating-server
' licenses, roaming and expiry. The constructor seeds registry defaults and loads the
' floating-server settings. It then checks the activation-key license first and falls back to the
' floating one only when that is not valid. Each operation pushes bound settings into a back end,
' calls it, then refreshes properties from it, so IsValid shows whichever back end reported last.
' Dispatcher-marshaled accessors work from any thread; other members need the owning thread.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Threading
Imports SolbeLia.Security.Interop
Imports Microsoft.Win32

''' <summary>
''' Object which activates a license key or updates an Rlm license.
''' </summary>
''' <remarks>
''' 5.9.69: Moved from ObveVik.
''' </remarks>
Public Class LicenseActivator
    Inherits DependencyObject
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Activation-key license for this instance; InitLicense configures it, and Activate and
    ''' Release copy ActivationKey and the proxy settings into it before each call.
    ''' </summary>
    Private _license As New License
    ''' <summary>
    ''' Shared by every instance, so the first UpdateRlmLicense call in the process creates and
    ''' initializes it and later calls only refresh it; it stays Nothing until then.
    ''' </summary>
    Private Shared _rlmLicense As LicenseWrapper


#Region " Dependency Properties "
    ''' <summary>
    ''' Default is String.Empty; Activate reads this key and UpdateProperties writes back whatever
    ''' key _license ends up holding.
    ''' </summary>
    Public Shared ReadOnly ActivationKeyProperty As DependencyProperty = DependencyProperty.Register(
        "ActivationKey", GetType(String), GetType(LicenseActivator),
        New FrameworkPropertyMetadata(String.Empty))
    ''' <summary>
    ''' Has no public setter; only UpdateProperties and UpdateRlmLicense write it, each from its own
    ''' back end, so whichever of them ran last decides its value.
    ''' </summary>
    Public Shared ReadOnly IsValidProperty As DependencyProperty = DependencyProperty.Register(
        "IsValid", GetType(Boolean), GetType(LicenseActivator),
        New FrameworkPropertyMetadata(Nothing))
    ''' <summary>
    ''' This value and the proxy and 100-continue values below stay on this object until
    ''' SetLicenseAdvancedSettings copies them into _license.
    ''' </summary>
    Public Shared ReadOnly UseProxyServerProperty As DependencyProperty = DependencyProperty.Register(
       "UseProxyServer", GetType(Boolean), GetType(LicenseActivator),
       New FrameworkPropertyMetadata(False))
    Public Shared ReadOnly ProxyUserProperty As DependencyProperty = DependencyProperty.Register(
        "ProxyUser", GetType(String), GetType(LicenseActivator),
        New FrameworkPropertyMetadata(String.Empty))
    Public Shared ReadOnly ProxyPasswordProperty As DependencyProperty = DependencyProperty.Register(
        "ProxyPassword", GetType(String), GetType(LicenseActivator),
        New FrameworkPropertyMetadata(String.Empty))
    Public Shared ReadOnly ProxyDomainProperty As DependencyProperty = DependencyProperty.Register(
        "ProxyDomain", GetType(String), GetType(LicenseActivator),
        New FrameworkPropertyMetadata(String.Empty))
    '18647
    Public Shared ReadOnly Disable100ContinueProperty As DependencyProperty = DependencyProperty.Register(
      "Disable100Continue", GetType(Boolean), GetType(LicenseActivator),
      New FrameworkPropertyMetadata(False))

#End Region

#Region " Properties "
    ''' <summary>
    ''' Reads a shared member of the License type rather than the _license instance, so it does not
    ''' depend on InitLicense having run.
    ''' </summary>
    Public ReadOnly Property SwKey() As String
        Get
            Return License.Get16CharacterSolidWorksSerial
        End Get
    End Property
    Public Property ActivationKey() As String
        Get
            Return GetActivationKey()
        End Get
        Set(value As String)
            SetActivationKey(value)
        End Set
    End Property
    ''' <summary>
    ''' CheckAccess is true only on the thread that owns this object. From any other thread,
    ''' Dispatcher.Invoke runs this same function on the owning thread and blocks until it returns,
    ''' and there the check passes. Every Get/Set pair below repeats this pattern.
    ''' </summary>
    Private Function GetActivationKey() As String
        If Me.CheckAccess() Then
            Return CType(Me.GetValue(ActivationKeyProperty), String)
        Else
            Return CType(Me.Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of String)(AddressOf GetActivationKey)), String)
        End If
    End Function
    Private Sub SetActivationKey(value As String)
        If Me.CheckAccess() Then
            SetValue(ActivationKeyProperty, value)
        Else
            Me.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of String)(AddressOf SetActivationKey), value)
        End If
    End Sub
    Public ReadOnly Property IsValid() As Boolean
        Get
            Return GetIsValid()
        End Get
    End Property
    Private Function GetIsValid() As Boolean
        If Me.CheckAccess() Then
            Return CType(Me.GetValue(IsValidProperty), Boolean)
        Else
            Return CType(Me.Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of Boolean)(AddressOf GetIsValid)), Boolean)
        End If
    End Function
    Private Sub SetIsValid(value As Boolean)
        If Me.CheckAccess() Then
            SetValue(IsValidProperty, value)
        Else
            Me.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of Boolean)(AddressOf SetIsValid), value)
        End If
    End Sub
    Public Property UseProxyServer() As Boolean
        Get
            Return GetUseProxyServer()
        End Get
        Set(value As Boolean)
            SetUseProxyServer(value)
        End Set
    End Property
    Private Function GetUseProxyServer() As Boolean
        If Me.CheckAccess() Then
            Return CType(Me.GetValue(UseProxyServerProperty), Boolean)
        Else
            Return CType(Me.Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of Boolean)(AddressOf GetUseProxyServer)), Boolean)
        End If
    End Function
    Private Sub SetUseProxyServer(value As Boolean)
        If Me.CheckAccess() Then
            SetValue(UseProxyServerProperty, value)
        Else
            Me.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of Boolean)(AddressOf SetUseProxyServer), value)
        End If
    End Sub
    Public Property ProxyUser() As String
        Get
            Return GetProxyUser()
        End Get
        Set(value As String)
            SetProxyUser(value)
        End Set
    End Property
    Private Function GetProxyUser() As String
        If Me.CheckAccess() Then
            Return CType(Me.GetValue(ProxyUserProperty), String)
        Else
            Return CType(Me.Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of String)(AddressOf GetProxyUser)), String)
        End If
    End Function
    Private Sub SetProxyUser(value As String)
        If Me.CheckAccess() Then
            SetValue(ProxyUserProperty, value)
        Else
            Me.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of String)(AddressOf SetProxyUser), value)
        End If
    End Sub

    Public Property ProxyPassword() As String
        Get
            Return GetProxyPassword()
        End Get
        Set(value As String)
            SetProxyPassword(value)
        End Set
    End Property
    Private Function GetProxyPassword() As String
        If Me.CheckAccess() Then
            Return CType(Me.GetValue(ProxyPasswordProperty), String)
        Else
            Return CType(Me.Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of String)(AddressOf GetProxyPassword)), String)
        End If
    End Function
    Private Sub SetProxyPassword(value As String)
        If Me.CheckAccess() Then
            SetValue(ProxyPasswordProperty, value)
        Else
            Me.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of String)(AddressOf SetProxyPassword), value)
        End If
    End Sub

    Public Property ProxyDomain() As String
        Get
            Return GetProxyDomain()
        End Get
        Set(value As String)
            SetProxyDomain(value)
        End Set
    End Property
    Private Function GetProxyDomain() As String
        If Me.CheckAccess() Then
            Return CType(Me.GetValue(ProxyDomainProperty), String)
        Else
            Return CType(Me.Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of String)(AddressOf GetProxyDomain)), String)
        End If
    End Function
    Private Sub SetProxyDomain(value As String)
        If Me.CheckAccess() Then
            SetValue(ProxyDomainProperty, value)
        Else
            Me.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of String)(AddressOf SetProxyDomain), value)
        End If
    End Sub

    '18647
    Public Property Disable100Continue() As Boolean
        Get
            Return GetDisable100Continue()
        End Get
        Set(value As Boolean)
            SetDisable100Continue(value)
        End Set
    End Property
    Private Function GetDisable100Continue() As Boolean
        If Me.CheckAccess() Then
            Return CType(Me.GetValue(Disable100ContinueProperty), Boolean)
        Else
            Return CType(Me.Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of Boolean)(AddressOf GetDisable100Continue)), Boolean)
        End If
    End Function
    Private Sub SetDisable100Continue(value As Boolean)
        If Me.CheckAccess() Then
            SetValue(Disable100ContinueProperty, value)
        Else
            Me.Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of Boolean)(AddressOf SetDisable100Continue), value)
        End If
    End Sub


    ''' <summary>
    ''' Gets or sets the type of license activation used.
    ''' </summary>
    ''' <value>Type: <see cref="ActivationType"/></value>
    Public Property SelectedActivationType As ActivationType
        Get
            ' Unlike the properties above, these accessors call GetValue and SetValue directly
            ' with no Dispatcher marshaling, so they work only on the owning thread; GetValue
            ' returns Object, converted implicitly to the declared type.
            Return GetValue(SelectedActivationTypeProperty)
        End Get
        Set(value As ActivationType)
            SetValue(SelectedActivationTypeProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Starts as Unknown; the constructor sets Internet, and UpdateRlmLicense switches it to
    ''' Floating when the floating license is valid. Release acts only for those two values.
    ''' </summary>
    Public Shared ReadOnly SelectedActivationTypeProperty As DependencyProperty = DependencyProperty.Register(
        "SelectedActivationType", GetType(ActivationType), GetType(LicenseActivator),
        New FrameworkPropertyMetadata(ActivationType.Unknown))
    ''' <summary>
    ''' Gets or sets the IP or URL of the floating license manager.
    ''' </summary>
    ''' <value><see cref="String"/></value>
    Public Property LicenseManagerUrl As String
        Get
            Return GetValue(LicenseManagerUrlProperty)
        End Get
        Set(value As String)
            SetValue(LicenseManagerUrlProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Filled from the registry in the constructor and written back, together with the port and
    ''' directory, by ActivateRlmLicense.
    ''' </summary>
    Public Shared ReadOnly LicenseManagerUrlProperty As DependencyProperty = DependencyProperty.Register(
        "LicenseManagerUrl", GetType(String), GetType(LicenseActivator),
         New FrameworkPropertyMetadata(String.Empty))
    ''' <summary>
    ''' Gets or sets the port associated with the floating license manager.
    ''' </summary>
    ''' <value><see cref="String"/></value>
    Public Property LicenseManagerPort As String
        Get
            Return GetValue(LicenseManagerPortProperty)
        End Get
        Set(value As String)
            SetValue(LicenseManagerPortProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Kept as a string; InitRegistry's default is "0", and the value is written verbatim into the
    ''' HOST line of the floating license file.
    ''' </summary>
    Public Shared ReadOnly LicenseManagerPortProperty As DependencyProperty = DependencyProperty.Register(
        "LicenseManagerPort", GetType(String), GetType(LicenseActivator),
       New FrameworkPropertyMetadata(String.Empty))
    ''' <summary>
    ''' Gets or sets the name of the license file directory.
    ''' </summary>
    ''' <value><see cref="String"/></value>
    Public Property LicenseFileDirectory As String
        Get
            Return GetValue(LicenseFileDirectoryProperty)
        End Get
        Set(value As String)
            SetValue(LicenseFileDirectoryProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Directory where WriteFloatingLicenseFile creates the license file; it must already exist,
    ''' because this class creates only InitRegistry's default directory.
    ''' </summary>
    Public Shared ReadOnly LicenseFileDirectoryProperty As DependencyProperty = DependencyProperty.Register(
        "LicenseFileDirectory", GetType(String), GetType(LicenseActivator),
        New FrameworkPropertyMetadata(String.Empty))
    ''' <summary>
    ''' Gets a value indicating if the license is roaming.
    ''' </summary>
    ''' <value><see cref="Boolean"/></value>
    ''' <remarks>Roaming licenses are foating licenses checked out locally to enable user to work while disconnected from the network.</remarks>
    Public Property IsRoaming As Boolean
        Get
            Return GetValue(IsRoamingProperty)
        End Get
        Set(value As Boolean)
            SetValue(IsRoamingProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Set from the floating wrapper by UpdateRlmLicense; Roam reads it to choose between checking
    ''' a license out and returning it.
    ''' </summary>
    Public Shared ReadOnly IsRoamingProperty As DependencyProperty = DependencyProperty.Register(
        "IsRoaming", GetType(Boolean), GetType(LicenseActivator),
         New FrameworkPropertyMetadata(False))
    ''' <summary>
    ''' Gets a value indicating the expiration date.
    ''' </summary>
    ''' <value>Type: <see cref="Date"/></value>
    ''' <remarks>
    ''' Test licenses have an expiration date. 
    ''' will be <see cref="String.Empty"/>, if there is no expiration date.
    ''' </remarks>
    Public Property ExpirationDate As String
        Get
            Return GetValue(ExpirationDateProperty)
        End Get
        Set(value As String)
            SetValue(ExpirationDateProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Holds the floating license's expiry formatted with the current culture's short date pattern
    ''' "d", so its text differs between locales.
    ''' </summary>
    Public Shared ReadOnly ExpirationDateProperty As DependencyProperty = DependencyProperty.Register(
         "ExpirationDate", GetType(String), GetType(LicenseActivator),
         New FrameworkPropertyMetadata(String.Empty))
    Public Property LicenseType As String
        Get
            Return GetValue(LicenseTypeProperty)
        End Get
        Set(value As String)
            SetValue(LicenseTypeProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Copied from the floating wrapper's LicenseTypeString by UpdateRlmLicense.
    ''' </summary>
    Public Shared ReadOnly LicenseTypeProperty As DependencyProperty = DependencyProperty.Register(
         "LicenseType", GetType(String), GetType(LicenseActivator),
         New FrameworkPropertyMetadata(String.Empty))

    ''' <summary>
    ''' Reads the shared floating wrapper directly, so UpdateRlmLicense must have run once in the
    ''' process first. This is a plain property, and UpdateRlmLicense raises PropertyChanged for it
    ''' when the wrapper is created.
    ''' </summary>
    Public ReadOnly Property HostId As String
        Get
            Return _rlmLicense.HostId
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Creates a new license activator object.
    ''' </summary>
    ''' <remarks>5.9.69: No longer generated from a file.</remarks>
    Public Sub New()
        MyBase.New()
        'If not in design mode, initialize license settings and update.
        If Not DesignerProperties.GetIsInDesignMode(Me) Then
            ' Internet is the starting mode; UpdateRlmLicense may replace it with Floating below.
            SelectedActivationType = ActivationType.Internet
            InitLicense()
            ' InitRegistry must run before the reads below: it creates the Security key and any
            ' missing values, so GetRegistryValue finds the key and, on a first run, gets "0" for
            ' the port.
            InitRegistry()
            LicenseManagerUrl = GetRegistryValue("LicenseManagerUrl")
            LicenseManagerPort = GetRegistryValue("LicenseManagerPort")
            LicenseFileDirectory = GetRegistryValue("LicenseFileDirectoryName")
            ' InitLicense has just set IsValid from the activation-key license; the floating
            ' license is checked only when that license is not valid.
            If IsValid = False Then
                UpdateRlmLicense()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates and initializes the shared wrapper on first use and otherwise asks it to re-read its
    ''' license. It then copies validity, roaming state, expiry and type into the properties. A
    ''' valid result switches SelectedActivationType to Floating, but an invalid one leaves the
    ''' current type unchanged. SetValue is called directly, so this must run on the owning thread.
    ''' </summary>
    Public Sub UpdateRlmLicense()
        If _rlmLicense Is Nothing Then
            _rlmLicense = New LicenseWrapper
            _rlmLicense.Initialize(ProductName)
            ' HostId is not a dependency property, so bindings learn of the new wrapper only
            ' through this event.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("HostId"))
        Else
            _rlmLicense.UpdateLicense()
        End If
        SetValue(IsValidProperty, _rlmLicense.IsLicenseValid)
        If IsValid = True Then
            SelectedActivationType = ActivationType.Floating
        End If
        IsRoaming = _rlmLicense.IsRoaming
        ' A license with no expiration date clears the property to String.Empty rather than
        ' keeping the previous text.
        If _rlmLicense.ExpirationDate.HasValue Then
            ExpirationDate = _rlmLicense.ExpirationDate.Value.ToString("d")
        Else
            ExpirationDate = String.Empty
        End If
        LicenseType = _rlmLicense.LicenseTypeString
    End Sub

    ''' <summary>
    ''' Ensures the Software, company, ProductName and Security chain of keys exists under
    ''' HKEY_CURRENT_USER, opening each level writable or creating it when absent. It then writes a
    ''' default for each setting that has no value yet; existing values are left untouched, so user
    ''' settings survive restarts.
    ''' </summary>
    Private Sub InitRegistry()
        Dim companyKey As String = "GarneRia Software"
        Dim appKey As String = ProductName
        Dim securityKey As String = "Security"

        Dim softwareKey As String = "Software"
        Dim companyPath As String = softwareKey & "\" & companyKey
        Dim productPath As String = companyPath & "\" & ProductName
        Dim securityPath As String = productPath & "\" & securityKey
        Dim cwRegKey As RegistryKey = Registry.CurrentUser
        Dim softRegKey As RegistryKey = cwRegKey.OpenSubKey(softwareKey, True)
        Dim compRegKey As RegistryKey = Nothing
        Dim appRegKey As RegistryKey = Nothing
        Dim secRegKey As RegistryKey = Nothing

        ' GetSubKeyNames lists only direct children, so each level is checked against its parent
        ' before it is created or opened.
        If softRegKey.GetSubKeyNames().Contains(companyKey) = False Then
            compRegKey = softRegKey.CreateSubKey(companyKey)
        Else
            compRegKey = softRegKey.OpenSubKey(companyKey, True)
        End If
        If compRegKey.GetSubKeyNames.Contains(appKey) = False Then
            appRegKey = compRegKey.CreateSubKey(appKey)
        Else
            appRegKey = cwRegKey.OpenSubKey(productPath, True)
        End If
        If appRegKey.GetSubKeyNames.Contains(securityKey) = False Then
            secRegKey = appRegKey.CreateSubKey(securityKey)
        Else
            secRegKey = cwRegKey.OpenSubKey(securityPath, True)
        End If

        'Set default values if they are not set or are null
        If secRegKey.GetValue("ActivationServerUrl") Is Nothing Then
            secRegKey.SetValue("ActivationServerUrl", "http://activation.solbelia.com")
        End If
        If secRegKey.GetValue("LicenseFileDirectoryName") Is Nothing Then
            ' The default directory lies under the common application data folder and is created
            ' here before its path is stored.
            Dim licenseDirectoryName As String = Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) & "\ObveVik 5"
            Dim licenseDirectoryInfo As New IO.DirectoryInfo(licenseDirectoryName)
            If Not licenseDirectoryInfo.Exists Then
                licenseDirectoryInfo.Create()
            End If
            secRegKey.SetValue("LicenseFileDirectoryName", licenseDirectoryName)
        End If
        If secRegKey.GetValue("LicenseManagerUrl") Is Nothing Then
            secRegKey.SetValue("LicenseManagerUrl", "")
        End If
        If secRegKey.GetValue("LicenseSource") Is Nothing Then
            secRegKey.SetValue("LicenseSource", "LicenseManager")
        End If
        If secRegKey.GetValue("LicenseManagerHostId") Is Nothing Then
            secRegKey.SetValue("LicenseManagerHostId", "")
        End If
        If secRegKey.GetValue("LicenseManagerPort") Is Nothing Then
            ' The port default is the string "0", not a number, matching how LicenseManagerPort is
            ' read and written as text.
            secRegKey.SetValue("LicenseManagerPort", "0")
        End If

    End Sub

    ''' <summary>
    ''' Writes into the Security key that InitRegistry creates; registry key names are
    ''' case-insensitive, so this path resolves to that key despite the different letter case.
    ''' OpenSubKey returns Nothing when the key does not exist, so InitRegistry must have run first.
    ''' </summary>
    Private Sub SetRegistryValue(name As String, value As String)
        Dim securityPath As String = "Software\Garneria Software\ObveVik\Security"
        Dim regKey As RegistryKey = Registry.CurrentUser
        Dim securityRegKey As RegistryKey = regKey.OpenSubKey(securityPath, True)
        securityRegKey.SetValue(name, value)
    End Sub

    ''' <summary>
    ''' Returns the named value from the same Security key, converted from Object to String; a value
    ''' name that is absent yields Nothing.
    ''' </summary>
    Private Function GetRegistryValue(name As String) As String
        Dim securityPath As String = "Software\Garneria Software\ObveVik\Security"
        Dim regKey As RegistryKey = Registry.CurrentUser
        Dim securityRegKey As RegistryKey = regKey.OpenSubKey(securityPath, True)
        Return securityRegKey.GetValue(name)
    End Function
    ''' <summary>
    ''' Must run before any _license network call, because this is the only place the proxy
    ''' credentials and the 100-continue flag are read from the bound properties.
    ''' </summary>
    Private Sub SetLicenseAdvancedSettings()
        '18647
        _license.UseProxyServer = UseProxyServer
        _license.ProxyDomain = ProxyDomain
        _license.ProxyUser = ProxyUser
        _license.ProxyPassword = ProxyPassword
        _license.Disable100Continue = Disable100Continue
    End Sub
    ''' <summary>
    ''' Validates ActivationKey through _license. On success it returns Valid True with a fixed
    ''' message. On failure it still refreshes IsValid and ActivationKey from _license and then
    ''' rethrows, so a result with Valid False is never returned.
    ''' </summary>
    Public Function Activate() As ValidationResult
        Dim result As New ValidationResult
        _license.ActivationKey = ActivationKey
        SetLicenseAdvancedSettings()
        result.Valid = False
        result.Message = String.Empty
        Dim validateException As Exception = Nothing
        Try
            _license.Validate()
            result.Valid = True
            result.Message = "License activated."
        Catch ex As Exception
            validateException = ex
            result.Valid = False
            result.Message = ex.Message
        End Try
        ' Runs on both paths, so the bound properties reflect _license even after a failed
        ' validation.
        UpdateProperties()
        'The exception is passed on so that the caller can handle it with a prompt.
        If validateException IsNot Nothing Then
            Throw validateException
        End If
        Return result
    End Function

    ''' <summary>
    ''' Saves the three floating-server settings to the registry so the next constructor reloads
    ''' them, writes the license file that points at the server, then refreshes the floating
    ''' license. On failure, the message comes from the wrapper.
    ''' </summary>
    Public Function ActivateRlmLicense() As ValidationResult
        Dim result As New ValidationResult
        SetRegistryValue("LicenseFileDirectoryName", LicenseFileDirectory)
        SetRegistryValue("LicenseManagerUrl", LicenseManagerUrl)
        SetRegistryValue("LicenseManagerPort", LicenseManagerPort)

        WriteFloatingLicenseFile()

        UpdateRlmLicense()
        result.Valid = _rlmLicense.IsLicenseValid
        If result.Valid = True Then
            result.Message = "License activated."
        Else
            result.Message = _rlmLicense.Message
        End If
        Return result
    End Function

    ''' <summary>
    ''' Writes two lines: a HOST line holding the server, the literal any and the port, then a fixed
    ''' ISV line. For example, server lmhost and port 5053 give "HOST lmhost any 5053". The
    ''' directory is used as is and is not created here.
    ''' </summary>
    Private Sub WriteFloatingLicenseFile()
        ' With directory "C:\ProgramData\ObveVik 5" and product "ObveVik", this yields
        ' "C:\ProgramData\ObveVik 5\ObveVik Floating.lic". StreamWriter overwrites any
        ' existing file.
        Dim floatingFilePath As String = String.Format("{0}\{1} Floating.lic", LicenseFileDirectory, _license.ProductName)
        Using licenseStream As New IO.StreamWriter(floatingFilePath)
            licenseStream.WriteLine("HOST {0} {1} {2}", LicenseManagerUrl, "any", LicenseManagerPort)
            licenseStream.WriteLine("ISV garneria")
            licenseStream.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Copies validity and activation key from _license into the dependency properties with
    ''' SetValue, so it must run on the owning thread; it overwrites any IsValid that
    ''' UpdateRlmLicense set.
    ''' </summary>
    Private Sub UpdateProperties()
        SetValue(IsValidProperty, _license.IsValid)
        SetValue(ActivationKeyProperty, _license.ActivationKey)
    End Sub

    ''' <summary>
    ''' Configures _license with this product's identity, version 5.0, keys and service address,
    ''' then loads its stored keys and publishes the resulting state. In the constructor,
    ''' ActivationKey still holds its registered default at this point.
    ''' </summary>
    Private Sub InitLicense()
        _license.ActivationKey = ActivationKey
        _license.EncryptionKey = "<encryption-key>"
        _license.ProductGuid = "<product-guid>"
        _license.ProductName = ProductName
        _license.ProductId = 1
        _license.MajorVersion = 5
        _license.MinorVersion = 0
        _license.LicensingVersion = "5.0.00"
        _license.CommunicationEncryptionKey = "<communication-encryption-key>"
        _license.ServerAddress = "http://quicklicensemanager.com/garneria/qlm/qlmservice.asmx"
        ' LoadKeys runs after every setting above, and UpdateProperties runs after it, so IsValid
        ' shows _license's state after loading by the time the constructor checks it.
        _license.LoadKeys()
        UpdateProperties()
    End Sub

    ''' <summary>
    ''' Releases whichever license SelectedActivationType names; for Unknown it does nothing.
    ''' </summary>
    Public Sub Release()
        If SelectedActivationType = ActivationType.Internet Then
            _license.ActivationKey = ActivationKey
            SetLicenseAdvancedSettings()
            Try
                ' After a successful release, the floating license is refreshed, which may set
                ' IsValid and switch the type to Floating. UpdateProperties then runs last, so
                ' IsValid ends up showing the activation-key license.
                _license.Release()
                UpdateRlmLicense()
            Catch ex As Exception
                ' On failure, the properties are still refreshed from _license before the
                ' exception propagates.
                UpdateProperties()
                Throw ex
            End Try
            UpdateProperties()
        ElseIf SelectedActivationType = ActivationType.Floating Then
            Try
                ' Finally refreshes the floating properties whether or not the release throws; any
                ' exception still reaches the caller.
                _rlmLicense.Release()
            Finally
                UpdateRlmLicense()
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Toggles roaming: when not roaming it checks the license out for the given number of days,
    ''' and otherwise it returns it and days is ignored. It does nothing before the wrapper exists,
    ''' and in Finally it refreshes IsRoaming and the other properties even if the call throws.
    ''' </summary>
    Public Sub Roam(days As Integer)
        If _rlmLicense Is Nothing Then Exit Sub
        Try
            If IsRoaming = False Then
                _rlmLicense.Roam(days)
            Else
                _rlmLicense.ReturnRoaming()
            End If
        Finally
            UpdateRlmLicense()

        End Try
    End Sub
    ''' <summary>
    ''' Serves as the registry key, the wrapper's product name and _license.ProductName, which also
    ''' names the floating license file.
    ''' </summary>
    Private Const ProductName As String = "ObveVik"
    ''' <summary>
    ''' Raised only for HostId; the dependency properties notify bindings through WPF itself.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
End Class
