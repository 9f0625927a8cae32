Imports System.ComponentModel
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows
Imports Microsoft.Win32
Imports SolbeLia.Security.Interop

''' <summary>
''' Base of the ObveVik activation providers: QLM activates a single license over the internet, RLM
''' activates node-locked licenses with the license activator program and takes floating licenses
''' from a license manager. Holds the settings that the license window binds and keeps them in the
''' current user's registry, under Software\Garneria Software\ObveVik\Security, where the RLM license
''' wrapper reads them. The RLM license wrapper is shared by all providers.
''' </summary>
Public MustInherit Class ActivationProvider
    Inherits DependencyObject
    Implements INotifyPropertyChanged

    Public Delegate Sub RefreshCallBack()

    Private Const SecurityKeyPath As String = "Software\Garneria Software\ObveVik\Security"
    Private Const SecurityKeyName As String = "HKEY_CURRENT_USER\" & SecurityKeyPath

    Private Shared _globalProviderType As ActivationProviderType = ActivationProviderType.Unknown
    Private Shared _rlmLicense As LicenseWrapper

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region " Provider selection "

    ''' <summary>
    ''' When set, the QLM provider hands over to RLM licensing instead of releasing a QLM license.
    ''' </summary>
    Public Shared Property ForceRlm As Boolean

    ''' <summary>
    ''' The licensing system in use: the last provider made sets it, and it is kept in the registry
    ''' value ActivationProvider for the next start.
    ''' </summary>
    Public Shared ReadOnly Property GlobalProviderType As ActivationProviderType
        Get
            If _globalProviderType = ActivationProviderType.Unknown Then
                [Enum].TryParse(CStr(Registry.GetValue(SecurityKeyName, "ActivationProvider", Nothing)), _globalProviderType)
            End If
            Return _globalProviderType
        End Get
    End Property

    Protected Shared Sub SetGlobalProviderType(value As ActivationProviderType)
        _globalProviderType = value
        Registry.SetValue(SecurityKeyName, "ActivationProvider", value.ToString())
    End Sub

    ''' <summary>
    ''' A provider of the licensing system in use; QLM when none is known yet.
    ''' </summary>
    Public Shared Function CreateGlobalProvider() As ActivationProvider
        If GlobalProviderType = ActivationProviderType.RLM Then Return New RlmProvider()
        Return New QlmProvider()
    End Function

    ''' <summary>
    ''' RLM activation keys are four groups of four characters, as in AB12-CD34-EF56-GH78; any other
    ''' key is a QLM key.
    ''' </summary>
    Public Shared Function GetProviderFromKey(activationKey As String) As ActivationProvider
        If Regex.IsMatch(activationKey, "^\w{4}-\w{4}-\w{4}-\w{4}$") Then Return New RlmProvider()
        Return New QlmProvider()
    End Function

#End Region

#Region " SolidWorks serial number "

    ''' <summary>
    ''' The SolidWorks serial number of this machine, cut to 16 characters: from Licenses\Serial
    ''' Numbers, else from Security, under HKLM\SOFTWARE\SolidWorks. Throws LicenseException when
    ''' neither holds one.
    ''' </summary>
    Public Shared Function Get16CharacterSolidWorksSerial() As String
        Dim serial As String = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\SolidWorks\Licenses\Serial Numbers", "SolidWorks", Nothing))
        If serial Is Nothing Then serial = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\SolidWorks\Security", "Serial Number", Nothing))
        If serial Is Nothing Then Throw New LicenseException("Could not read SolidWorks serial number from registry.")
        Return Get16DigitSerialNumber(serial)
    End Function

    ''' <summary>
    ''' Trims, removes the spaces and keeps the first 16 characters; fewer than 16 throws.
    ''' </summary>
    Friend Shared Function Get16DigitSerialNumber(serial As String) As String
        Dim result As String = serial.Trim().Replace(" ", "")
        If result.Length < 16 Then Throw New LicenseException("Could not find 16 digit serial number")
        Return result.Substring(0, 16)
    End Function

#End Region

#Region " Properties "

    Public ReadOnly Property ProductName As String = "ObveVik"

    Public MustOverride ReadOnly Property HostId As String

    Public Shared ReadOnly IsValidProperty As DependencyProperty = DependencyProperty.Register(
        "IsValid", GetType(Boolean), GetType(ActivationProvider), New PropertyMetadata(False))

    Public ReadOnly Property IsValid As Boolean
        Get
            Return CBool(GetValue(IsValidProperty))
        End Get
    End Property

    Public Shared ReadOnly ActivationKeyProperty As DependencyProperty = DependencyProperty.Register(
        "ActivationKey", GetType(String), GetType(ActivationProvider), New PropertyMetadata(String.Empty))

    Public Property ActivationKey As String
        Get
            Return CStr(GetValue(ActivationKeyProperty))
        End Get
        Set(value As String)
            SetValue(ActivationKeyProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SelectedActivationTypeProperty As DependencyProperty = DependencyProperty.Register(
        "SelectedActivationType", GetType(ActivationType), GetType(ActivationProvider), New PropertyMetadata(ActivationType.Unknown))

    Public Property SelectedActivationType As ActivationType
        Get
            Return CType(GetValue(SelectedActivationTypeProperty), ActivationType)
        End Get
        Set(value As ActivationType)
            SetValue(SelectedActivationTypeProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LicenseManagerUrlProperty As DependencyProperty = DependencyProperty.Register(
        "LicenseManagerUrl", GetType(String), GetType(ActivationProvider), New PropertyMetadata(String.Empty))

    ''' <summary>
    ''' The name or address of the floating license manager.
    ''' </summary>
    Public Property LicenseManagerUrl As String
        Get
            Return CStr(GetValue(LicenseManagerUrlProperty))
        End Get
        Set(value As String)
            SetValue(LicenseManagerUrlProperty, value)
        End Set
    End Property

    Public Property LicenseManagerPort As String

    Public Shared ReadOnly LicenseFileDirectoryProperty As DependencyProperty = DependencyProperty.Register(
        "LicenseFileDirectory", GetType(String), GetType(ActivationProvider), New PropertyMetadata(String.Empty))

    Public Property LicenseFileDirectory As String
        Get
            Return CStr(GetValue(LicenseFileDirectoryProperty))
        End Get
        Set(value As String)
            SetValue(LicenseFileDirectoryProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsRoamingProperty As DependencyProperty = DependencyProperty.Register(
        "IsRoaming", GetType(Boolean), GetType(ActivationProvider), New PropertyMetadata(False))

    Public Property IsRoaming As Boolean
        Get
            Return CBool(GetValue(IsRoamingProperty))
        End Get
        Set(value As Boolean)
            SetValue(IsRoamingProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ExpirationDateProperty As DependencyProperty = DependencyProperty.Register(
        "ExpirationDate", GetType(String), GetType(ActivationProvider), New PropertyMetadata(String.Empty))

    ''' <summary>
    ''' The expiry date as a short date, empty for a permanent license.
    ''' </summary>
    Public Property ExpirationDate As String
        Get
            Return CStr(GetValue(ExpirationDateProperty))
        End Get
        Set(value As String)
            SetValue(ExpirationDateProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LicenseTypeProperty As DependencyProperty = DependencyProperty.Register(
        "LicenseType", GetType(String), GetType(ActivationProvider), New PropertyMetadata(String.Empty))

    Public Property LicenseType As String
        Get
            Return CStr(GetValue(LicenseTypeProperty))
        End Get
        Set(value As String)
            SetValue(LicenseTypeProperty, value)
        End Set
    End Property

    Public Property UseProxyServer As Boolean
    Public Property ProxyUser As String
    Public Property ProxyPassword As String
    Public Property ProxyDomain As String
    Public Property Disable100Continue As Boolean

    ''' <summary>
    ''' Nothing until a provider calls CreateRlmLicense.
    ''' </summary>
    Protected ReadOnly Property RlmLicense As LicenseWrapper
        Get
            Return _rlmLicense
        End Get
    End Property

    Protected Sub CreateRlmLicense()
        _rlmLicense = New LicenseWrapper()
    End Sub

    Protected Sub NotifyPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(sender, e)
    End Sub

#End Region

#Region " Activation "

    Public MustOverride Sub UpdateRlmLicense()
    Public MustOverride Function ActivateSingle() As ValidationResult
    Public MustOverride Function ActivateFloating() As ValidationResult
    Public MustOverride Sub Release()
    Public MustOverride Sub Roam(days As Integer)

    ''' <summary>
    ''' Sets up the provider's own license before the registry is read.
    ''' </summary>
    Protected Overridable Sub InitLicense()
    End Sub

    ''' <summary>
    ''' Writes the activation key out to the registry.
    ''' </summary>
    Protected Overridable Sub UpdateProperties()
        SetRegistryValue("ActivationKey", ActivationKey)
    End Sub

    ''' <summary>
    ''' Only a provider that can refresh its license does so and then calls callback.
    ''' </summary>
    Public Overridable Sub RefreshLicense(callback As RefreshCallBack)
    End Sub

    Public Overridable ReadOnly Property CanRefreshLicense As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' A floating license: the license manager's address goes into the floating license file in the
    ''' license file directory, and the RLM license is read again from it.
    ''' </summary>
    Protected Function ActivateRlmFloatingLicense() As ValidationResult
        SaveRegistry()
        Using writer As New StreamWriter(Path.Combine(LicenseFileDirectory, ProductName & " Floating.lic"))
            writer.WriteLine("HOST {0} {1} {2}", LicenseManagerUrl, "any", LicenseManagerPort)
            writer.WriteLine("ISV garneria")
        End Using
        UpdateRlmLicense()
        Dim result As New ValidationResult()
        result.Valid = RlmLicense.IsLicenseValid
        result.Message = If(result.Valid, "License activated.", RlmLicense.Message)
        Return result
    End Function

    ''' <summary>
    ''' The node-locked RLM license file that the license activator writes.
    ''' </summary>
    Protected Function GetRLMFileName() As String
        Return ProductName & ".lic"
    End Function

    ''' <summary>
    ''' The license activator's arguments for command a (activate) or r (release) with the activation
    ''' key. Read here, on the provider's thread, so that RunActivator can run on another.
    ''' </summary>
    Protected Function CreateActivatorArguments(command As String) As String
        Return String.Format("-{0} ""{1}"" -h ""{2}"" -s ""{3}"" -d ""{4}"" -v 5.0 -t 30 -f ""{5}"" -pn {6} -pa {6} -lt Permanent",
                             command, ActivationKey, HostId, GetRegistryValue("ActivationServerUrl"), LicenseFileDirectory, GetRLMFileName(), ProductName)
    End Function

    ''' <summary>
    ''' Runs the license activator program, SolbeLia.LicenseActivator.exe beside this assembly, with
    ''' args, or with the arguments for command when args is empty. An exit code other than 0 throws
    ''' LicenseException with the program's output.
    ''' </summary>
    Protected Sub RunActivator(command As String, args As String)
        If String.IsNullOrEmpty(args) Then args = CreateActivatorArguments(command)
        Dim fileName As String = Path.Combine(Path.GetDirectoryName(GetType(ActivationProvider).Assembly.Location), "SolbeLia.LicenseActivator.exe")
        Dim startInfo As New ProcessStartInfo(fileName, args) With {.CreateNoWindow = True, .UseShellExecute = False, .RedirectStandardOutput = True}
        Using activator As Process = Process.Start(startInfo)
            Dim output As String = activator.StandardOutput.ReadToEnd()
            activator.WaitForExit()
            If activator.ExitCode <> 0 Then Throw New LicenseException(output.Trim())
        End Using
    End Sub

#End Region

#Region " Registry "

    Protected Sub EnsureRegistryProductKeys()
        Registry.CurrentUser.CreateSubKey(SecurityKeyPath).Close()
    End Sub

    ''' <summary>
    ''' Sets the defaults of the settings that are not set yet; the default license file directory
    ''' is made.
    ''' </summary>
    Protected Sub InitRegistry()
        If GetRegistryValue("ActivationServerUrl") Is Nothing Then SetRegistryValue("ActivationServerUrl", "http://activation.solbelia.com")
        If GetRegistryValue("LicenseFileDirectoryName") Is Nothing Then
            Dim licenseDirectoryName As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ObveVik 5")
            Directory.CreateDirectory(licenseDirectoryName)
            SetRegistryValue("LicenseFileDirectoryName", licenseDirectoryName)
        End If
        If GetRegistryValue("LicenseManagerUrl") Is Nothing Then SetRegistryValue("LicenseManagerUrl", "")
        If GetRegistryValue("LicenseSource") Is Nothing Then SetRegistryValue("LicenseSource", "LicenseManager")
        If GetRegistryValue("LicenseManagerHostId") Is Nothing Then SetRegistryValue("LicenseManagerHostId", "")
        If GetRegistryValue("LicenseManagerPort") Is Nothing Then SetRegistryValue("LicenseManagerPort", "0")
    End Sub

    Protected Sub LoadRegistry()
        ActivationKey = If(GetRegistryValue("ActivationKey"), ActivationKey)
        LicenseManagerUrl = GetRegistryValue("LicenseManagerUrl")
        LicenseManagerPort = GetRegistryValue("LicenseManagerPort")
        LicenseFileDirectory = GetRegistryValue("LicenseFileDirectoryName")
    End Sub

    ''' <summary>
    ''' Writes the settings that the license window edits.
    ''' </summary>
    Public Sub SaveRegistry()
        SetRegistryValue("ActivationKey", ActivationKey)
        SetRegistryValue("LicenseManagerUrl", LicenseManagerUrl)
        SetRegistryValue("LicenseManagerPort", LicenseManagerPort)
        SetRegistryValue("LicenseFileDirectoryName", LicenseFileDirectory)
    End Sub

    Protected Sub SetRegistryValue(name As String, value As String)
        Registry.SetValue(SecurityKeyName, name, If(value, String.Empty))
    End Sub

    Private Function GetRegistryValue(name As String) As String
        Return CStr(Registry.GetValue(SecurityKeyName, name, Nothing))
    End Function

#End Region

End Class
