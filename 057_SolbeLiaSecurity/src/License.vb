' Wraps a QlmLicense object in a WPF DependencyObject. Its dependency properties hold the product
' definition, the keys, the server settings and the proxy settings, and the class drives license
' checking, online activation and release. Validate is the main entry point: it loads the stored
' keys and validates a stored PcKey locally. When no PcKey is stored, it checks the activation key
' with the server, requires the registry serial to match one listed in that key's user data,
' activates, validates the returned PcKey and stores it. Release checks the activation key, clears
' the stored keys and then releases this computer on the server. Nearly every operation first
' calls DefineProduct so that QlmLicense reflects the current property values.
Imports System.Text
Imports InteractiveStudios.QlmLicenseLib
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Threading
Imports System.ComponentModel

''' <summary>
''' Holds license settings as dependency properties so they can be bound from WPF, while the private
''' QlmLicense field does the storage, validation and server work.
''' </summary>
Public Class License
    Inherits DependencyObject

    ''' <summary>
    ''' The QlmLicense instance is created only outside the designer; in design mode _license stays
    ''' Nothing, so the methods that use it need a runtime instance.
    ''' </summary>
    Public Sub New()
        If Not DesignerProperties.GetIsInDesignMode(Me) Then
            _license = New QlmLicense()
        End If
    End Sub

    ''' <summary>
    ''' Reused across all operations; DefineProduct reconfigures it from the current property values
    ''' before each use.
    ''' </summary>
    Private _license As QlmLicense

    ''' <summary>
    ''' Assigned to the QlmLicense object inside DefineProduct on every call.
    ''' </summary>
    Friend ReadOnly Property PublicKey() As String
        Get
            Return "gZRBz+tioElWHw=="
        End Get
    End Property

#Region "Property - ActivationKey"

    ''' <summary>
    ''' Every settable property here follows one pattern. The CLR wrapper calls a private getter or
    ''' setter, which reads or writes the dependency property directly on the object's dispatcher
    ''' thread. On any other thread it re-invokes itself through Dispatcher.Invoke, where
    ''' CheckAccess then succeeds.
    ''' </summary>
    Public Property ActivationKey() As String
        Get
            Return GetActivationKey()
        End Get
        Set(ByVal value As String)
            SetActivationKey(value)
        End Set
    End Property

    Private Function GetActivationKey() As String
        If CheckAccess() Then
            Return CStr(GetValue(ActivationKeyProperty))
        Else
            ' Dispatcher.Invoke is synchronous: the calling thread waits until the dispatcher
            ' thread has run this same method and handed back its value, so the dispatcher thread
            ' must be free to process it.
            Return CStr(Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of String)(AddressOf GetActivationKey)))
        End If
    End Function

    Private Sub SetActivationKey(ByVal value As String)
        If CheckAccess() Then
            SetValue(ActivationKeyProperty, value)
        Else
            Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of String)(AddressOf SetActivationKey), value)
        End If
    End Sub

    ''' <summary>
    ''' LoadKeys and ClearKeys write the stored or cleared activation key through this property.
    ''' </summary>
    Public Shared ReadOnly ActivationKeyProperty As DependencyProperty = DependencyProperty.Register("ActivationKey", GetType(String), GetType(License), New FrameworkPropertyMetadata(Nothing))

#End Region

#Region "Property - ProductName"

    Public Property ProductName() As String
        Get
            Return GetProductName()
        End Get
        Set(ByVal value As String)
            SetProductName(value)
        End Set
    End Property

    Private Function GetProductName() As String
        If CheckAccess() Then
            Return CStr(GetValue(ProductNameProperty))
        Else
            Return CStr(Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of String)(AddressOf GetProductName)))
        End If
    End Function

    Private Sub SetProductName(ByVal value As String)
        If CheckAccess() Then
            SetValue(ProductNameProperty, value)
        Else
            Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of String)(AddressOf SetProductName), value)
        End If
    End Sub

    Public Shared ReadOnly ProductNameProperty As DependencyProperty = DependencyProperty.Register("ProductName", GetType(String), GetType(License), New FrameworkPropertyMetadata(Nothing))

#End Region

#Region "Property - EncryptionKey"

    Public Property EncryptionKey() As String
        Get
            Return GetEncryptionKey()
        End Get
        Set(ByVal value As String)
            SetEncryptionKey(value)
        End Set
    End Property

    Private Function GetEncryptionKey() As String
        If CheckAccess() Then
            Return CStr(GetValue(EncryptionKeyProperty))
        Else
            Return CStr(Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of String)(AddressOf GetEncryptionKey)))
        End If
    End Function

    Private Sub SetEncryptionKey(ByVal value As String)
        If CheckAccess() Then
            SetValue(EncryptionKeyProperty, value)
        Else
            Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of String)(AddressOf SetEncryptionKey), value)
        End If
    End Sub

    Public Shared ReadOnly EncryptionKeyProperty As DependencyProperty = DependencyProperty.Register("EncryptionKey", GetType(String), GetType(License), New FrameworkPropertyMetadata(Nothing))

#End Region

#Region "Property - ProductGuid"

    Public Property ProductGuid() As String
        Get
            Return GetProductGuid()
        End Get
        Set(ByVal value As String)
            SetProductGuid(value)
        End Set
    End Property

    Private Function GetProductGuid() As String
        If CheckAccess() Then
            Return CStr(GetValue(ProductGuidProperty))
        Else
            Return CStr(Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of String)(AddressOf GetProductGuid)))
        End If
    End Function

    Private Sub SetProductGuid(ByVal value As String)
        If CheckAccess() Then
            SetValue(ProductGuidProperty, value)
        Else
            Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of String)(AddressOf SetProductGuid), value)
        End If
    End Sub

    Public Shared ReadOnly ProductGuidProperty As DependencyProperty = DependencyProperty.Register("ProductGuid", GetType(String), GetType(License), New FrameworkPropertyMetadata(Nothing))

#End Region

#Region "Property - ProductId"

    Public Property ProductId() As Integer
        Get
            Return GetProductId()
        End Get
        Set(ByVal value As Integer)
            SetProductId(value)
        End Set
    End Property

    Private Function GetProductId() As Integer
        If CheckAccess() Then
            Return CInt(GetValue(ProductIdProperty))
        Else
            Return CInt(Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of Integer)(AddressOf GetProductId)))
        End If
    End Function

    Private Sub SetProductId(ByVal value As Integer)
        If CheckAccess() Then
            SetValue(ProductIdProperty, value)
        Else
            Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of Integer)(AddressOf SetProductId), value)
        End If
    End Sub

    Public Shared ReadOnly ProductIdProperty As DependencyProperty = DependencyProperty.Register("ProductId", GetType(Integer), GetType(License), New FrameworkPropertyMetadata(Nothing))

#End Region

#Region "Property - PcKey"

    Public Property PcKey() As String
        Get
            Return GetPcKey()
        End Get
        Set(ByVal value As String)
            SetPcKey(value)
        End Set
    End Property

    Private Function GetPcKey() As String
        If CheckAccess() Then
            Return CStr(GetValue(PcKeyProperty))
        Else
            Return CStr(Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of String)(AddressOf GetPcKey)))
        End If
    End Function

    Private Sub SetPcKey(ByVal value As String)
        If CheckAccess() Then
            SetValue(PcKeyProperty, value)
        Else
            Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of String)(AddressOf SetPcKey), value)
        End If
    End Sub

    Public Shared ReadOnly PcKeyProperty As DependencyProperty = DependencyProperty.Register("PcKey", GetType(String), GetType(License), New FrameworkPropertyMetadata(Nothing))

#End Region

#Region "Property - ServerAddress"

    Public Property ServerAddress() As String
        Get
            Return GetServerAddress()
        End Get
        Set(ByVal value As String)
            SetServerAddress(value)
        End Set
    End Property

    Private Function GetServerAddress() As String
        If CheckAccess() Then
            Return CStr(GetValue(ServerAddressProperty))
        Else
            Return CStr(Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of String)(AddressOf GetServerAddress)))
        End If
    End Function

    Private Sub SetServerAddress(ByVal value As String)
        If CheckAccess() Then
            SetValue(ServerAddressProperty, value)
        Else
            Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of String)(AddressOf SetServerAddress), value)
        End If
    End Sub

    Public Shared ReadOnly ServerAddressProperty As DependencyProperty = DependencyProperty.Register("ServerAddress", GetType(String), GetType(License), New FrameworkPropertyMetadata(Nothing))

#End Region

#Region "Property - ComputerName"

    ''' <summary>
    ''' Read live from Environment.MachineName on each access; sent together with ComputerId when
    ''' activating.
    ''' </summary>
    Public ReadOnly Property ComputerName() As String
        Get
            Return Environment.MachineName
        End Get
    End Property

#End Region

#Region "Property - ComputerId"

    ''' <summary>
    ''' Reads the serial number from the local-machine registry, trying the Licenses\Serial Numbers
    ''' subkey first and the Security subkey second. It returns the 16-character normalised form and
    ''' throws LicenseException when neither value exists or the value is too short.
    ''' </summary>
    Public Shared Function Get16CharacterSolidWorksSerial() As String
        Dim sw As String
        Const BaseRegistryKey As String = "SOFTWARE\SolidWorks"
        Dim localMachine As RegistryKey = Registry.LocalMachine
        Dim swKey As RegistryKey

        ' OpenSubKey returns Nothing for a missing key and opens it read-only, so an absent first
        ' location falls through to the second one instead of throwing.
        swKey = localMachine.OpenSubKey(BaseRegistryKey + "\Licenses\Serial Numbers")
        If swKey IsNot Nothing Then
            sw = CStr(swKey.GetValue("SolidWorks"))
            swKey.Close()
        End If

        ' sw is still Nothing here when either the first subkey or its value is missing, since
        ' GetValue returns Nothing for an absent value name.
        If sw Is Nothing Then
            swKey = localMachine.OpenSubKey(BaseRegistryKey + "\Security")
            If swKey IsNot Nothing Then
                sw = CStr(swKey.GetValue("Serial Number"))
                swKey.Close()
            End If
        End If
        ' Closes the LocalMachine base key after both lookups; each subkey was closed right after
        ' its own read.
        localMachine.Close()

        If sw Is Nothing Then
            Throw New LicenseException("Could not read SolidWorks serial number from registry.")
        End If
        sw = Get16DigitSerialNumber(sw)
        Return sw
    End Function

    ''' <summary>
    ''' Computed by FingerPrint.Value on each read. The same identifier is passed to
    ''' ValidateLicenseEx, ActivateLicense and ReleaseLicense.
    ''' </summary>
    Public ReadOnly Property ComputerId() As String
        Get
            Dim result As String = FingerPrint.Value()
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Normalises a serial for comparison by trimming, removing every space and keeping the first
    ''' 16 characters. Example: " 1234 5678 9012 3456 78" becomes "123456789012345678" (18
    ''' characters) and returns "1234567890123456", while a 15-character result throws
    ''' LicenseException. Only spaces are removed, so other separators stay inside and count toward
    ''' the length. Callers pass only non-Nothing strings.
    ''' </summary>
    Private Shared Function Get16DigitSerialNumber(ByVal serial As String) As String
        Dim result As String = serial.Trim().Replace(" ", "")
        If result.Length < 16 Then
            Throw New LicenseException("Could not find 16 digit serial number")
        End If
        Return result.Substring(0, 16)
    End Function

#End Region

#Region "Property - MajorVersion"

    Public Property MajorVersion() As Integer
        Get
            Return GetMajorVersion()
        End Get
        Set(ByVal value As Integer)
            SetMajorVersion(value)
        End Set
    End Property

    Private Function GetMajorVersion() As Integer
        If CheckAccess() Then
            Return CInt(GetValue(MajorVersionProperty))
        Else
            Return CInt(Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of Integer)(AddressOf GetMajorVersion)))
        End If
    End Function

    Private Sub SetMajorVersion(ByVal value As Integer)
        If CheckAccess() Then
            SetValue(MajorVersionProperty, value)
        Else
            Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of Integer)(AddressOf SetMajorVersion), value)
        End If
    End Sub

    Public Shared ReadOnly MajorVersionProperty As DependencyProperty = DependencyProperty.Register("MajorVersion", GetType(Integer), GetType(License), New FrameworkPropertyMetadata(Nothing))

#End Region

#Region "Property - MinorVersion"

    Public Property MinorVersion() As Integer
        Get
            Return GetMinorVersion()
        End Get
        Set(ByVal value As Integer)
            SetMinorVersion(value)
        End Set
    End Property

    Private Function GetMinorVersion() As Integer
        If CheckAccess() Then
            Return CInt(GetValue(MinorVersionProperty))
        Else
            Return CInt(Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of Integer)(AddressOf GetMinorVersion)))
        End If
    End Function

    Private Sub SetMinorVersion(ByVal value As Integer)
        If CheckAccess() Then
            SetValue(MinorVersionProperty, value)
        Else
            Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of Integer)(AddressOf SetMinorVersion), value)
        End If
    End Sub

    Public Shared ReadOnly MinorVersionProperty As DependencyProperty = DependencyProperty.Register("MinorVersion", GetType(Integer), GetType(License), New FrameworkPropertyMetadata(Nothing))

#End Region

#Region "Property - LicensingVersion"

    Public Property LicensingVersion() As String
        Get
            Return GetLicensingVersion()
        End Get
        Set(ByVal value As String)
            SetLicensingVersion(value)
        End Set
    End Property

    Private Function GetLicensingVersion() As String
        If CheckAccess() Then
            Return CStr(GetValue(LicensingVersionProperty))
        Else
            Return CStr(Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of String)(AddressOf GetLicensingVersion)))
        End If
    End Function

    Private Sub SetLicensingVersion(ByVal value As String)
        If CheckAccess() Then
            SetValue(LicensingVersionProperty, value)
        Else
            Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of String)(AddressOf SetLicensingVersion), value)
        End If
    End Sub

    Public Shared ReadOnly LicensingVersionProperty As DependencyProperty = DependencyProperty.Register("LicensingVersion", GetType(String), GetType(License), New FrameworkPropertyMetadata(Nothing))

#End Region

#Region "Property - CommunicationEncryptionKey"

    Public Property CommunicationEncryptionKey() As String
        Get
            Return GetCommunicationEncryptionKey()
        End Get
        Set(ByVal value As String)
            SetCommunicationEncryptionKey(value)
        End Set
    End Property

    Private Function GetCommunicationEncryptionKey() As String
        If CheckAccess() Then
            Return CStr(GetValue(CommunicationEncryptionKeyProperty))
        Else
            Return CStr(Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of String)(AddressOf GetCommunicationEncryptionKey)))
        End If
    End Function

    Private Sub SetCommunicationEncryptionKey(ByVal value As String)
        If CheckAccess() Then
            SetValue(CommunicationEncryptionKeyProperty, value)
        Else
            Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of String)(AddressOf SetCommunicationEncryptionKey), value)
        End If
    End Sub

    Public Shared ReadOnly CommunicationEncryptionKeyProperty As DependencyProperty = DependencyProperty.Register("CommunicationEncryptionKey", GetType(String), GetType(License), New FrameworkPropertyMetadata(Nothing))

#End Region

#Region "Property - Disable100Continue"

    Public Property Disable100Continue() As Boolean
        Get
            Return GetDisable100Continue()
        End Get
        Set(ByVal value As Boolean)
            SetDisable100Continue(value)
        End Set
    End Property

    Private Function GetDisable100Continue() As Boolean
        If CheckAccess() Then
            Return CBool(GetValue(Disable100ContinueProperty))
        Else
            Return CBool(Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of Boolean)(AddressOf GetDisable100Continue)))
        End If
    End Function

    Private Sub SetDisable100Continue(ByVal value As Boolean)
        If CheckAccess() Then
            SetValue(Disable100ContinueProperty, value)
        Else
            Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of Boolean)(AddressOf SetDisable100Continue), value)
        End If
    End Sub

    Public Shared ReadOnly Disable100ContinueProperty As DependencyProperty = DependencyProperty.Register("Disable100Continue", GetType(Boolean), GetType(License), New FrameworkPropertyMetadata(Nothing))

#End Region

#Region "Property - UseProxyServer"

    Public Property UseProxyServer() As Boolean
        Get
            Return GetUseProxyServer()
        End Get
        Set(ByVal value As Boolean)
            SetUseProxyServer(value)
        End Set
    End Property

    Private Function GetUseProxyServer() As Boolean
        If CheckAccess() Then
            Return CBool(GetValue(UseProxyServerProperty))
        Else
            Return CBool(Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of Boolean)(AddressOf GetUseProxyServer)))
        End If
    End Function

    Private Sub SetUseProxyServer(ByVal value As Boolean)
        If CheckAccess() Then
            SetValue(UseProxyServerProperty, value)
        Else
            Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of Boolean)(AddressOf SetUseProxyServer), value)
        End If
    End Sub

    Public Shared ReadOnly UseProxyServerProperty As DependencyProperty = DependencyProperty.Register("UseProxyServer", GetType(Boolean), GetType(License), New FrameworkPropertyMetadata(Nothing))

#End Region

#Region "Property - ProxyDomain"

    Public Property ProxyDomain() As String
        Get
            Return GetProxyDomain()
        End Get
        Set(ByVal value As String)
            SetProxyDomain(value)
        End Set
    End Property

    Private Function GetProxyDomain() As String
        If CheckAccess() Then
            Return CStr(GetValue(ProxyDomainProperty))
        Else
            Return CStr(Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of String)(AddressOf GetProxyDomain)))
        End If
    End Function

    Private Sub SetProxyDomain(ByVal value As String)
        If CheckAccess() Then
            SetValue(ProxyDomainProperty, value)
        Else
            Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of String)(AddressOf SetProxyDomain), value)
        End If
    End Sub

    Public Shared ReadOnly ProxyDomainProperty As DependencyProperty = DependencyProperty.Register("ProxyDomain", GetType(String), GetType(License), New FrameworkPropertyMetadata(Nothing))

#End Region

#Region "Property - ProxyUser"

    Public Property ProxyUser() As String
        Get
            Return GetProxyUser()
        End Get
        Set(ByVal value As String)
            SetProxyUser(value)
        End Set
    End Property

    Private Function GetProxyUser() As String
        If CheckAccess() Then
            Return CStr(GetValue(ProxyUserProperty))
        Else
            Return CStr(Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of String)(AddressOf GetProxyUser)))
        End If
    End Function

    Private Sub SetProxyUser(ByVal value As String)
        If CheckAccess() Then
            SetValue(ProxyUserProperty, value)
        Else
            Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of String)(AddressOf SetProxyUser), value)
        End If
    End Sub

    Public Shared ReadOnly ProxyUserProperty As DependencyProperty = DependencyProperty.Register("ProxyUser", GetType(String), GetType(License), New FrameworkPropertyMetadata(Nothing))

#End Region

#Region "Property - ProxyPassword"

    Public Property ProxyPassword() As String
        Get
            Return GetProxyPassword()
        End Get
        Set(ByVal value As String)
            SetProxyPassword(value)
        End Set
    End Property

    Private Function GetProxyPassword() As String
        If CheckAccess() Then
            Return CStr(GetValue(ProxyPasswordProperty))
        Else
            Return CStr(Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of String)(AddressOf GetProxyPassword)))
        End If
    End Function

    Private Sub SetProxyPassword(ByVal value As String)
        If CheckAccess() Then
            SetValue(ProxyPasswordProperty, value)
        Else
            Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of String)(AddressOf SetProxyPassword), value)
        End If
    End Sub

    Public Shared ReadOnly ProxyPasswordProperty As DependencyProperty = DependencyProperty.Register("ProxyPassword", GetType(String), GetType(License), New FrameworkPropertyMetadata(Nothing))

#End Region

    ''' <summary>
    ''' Pushes the product identity, public key and proxy settings into QlmLicense; it runs at the
    ''' start of almost every operation, so edits to the properties take effect on the next call. A
    ''' False result from QlmLicense.DefineProduct raises LicenseException before any key or proxy
    ''' state is touched.
    ''' </summary>
    Private Sub DefineProduct()
        If Not _license.DefineProduct(ProductId, ProductName, MajorVersion, MinorVersion, EncryptionKey, ProductGuid) Then
            Throw New LicenseException("Could not define product for license.")
        End If

        _license.PublicKey = PublicKey

        ' When the proxy is off, the three credentials are blanked so values set by an earlier
        ' call with the proxy on are not carried over.
        If UseProxyServer Then
            _license.UseProxyServer = True
            _license.ProxyUser = ProxyUser
            _license.ProxyPassword = ProxyPassword
            _license.ProxyDomain = ProxyDomain
        Else
            _license.UseProxyServer = False
            _license.ProxyUser = String.Empty
            _license.ProxyPassword = String.Empty
            _license.ProxyDomain = String.Empty
        End If
    End Sub

#Region "Load and Save keys"

    ''' <summary>
    ''' Re-reads the stored keys into ActivationKey and PcKey and then recomputes IsValid. When
    ''' nothing can be read, the properties keep whatever they held before; KeysCleared relies on
    ''' this after ClearKeys has emptied them.
    ''' </summary>
    Friend Sub LoadKeys()
        DefineProduct()
        Trace.WriteLine("Loading keys from machine storage.")

        Dim storedActivationKey As String = String.Empty
        Dim storedPcKey As String = String.Empty

        ' On success the two locals hold the stored keys, and these are copied into the
        ' properties.
        If _license.ReadKeysV3(storedActivationKey, storedPcKey) Then
            Trace.WriteLine("Found keys:")
            ActivationKey = storedActivationKey
            PcKey = storedPcKey
            ' Trace.WriteLine(value, category) logs each key under the given category name.
            Trace.WriteLine(ActivationKey, "Activation Key")
            Trace.WriteLine(PcKey, "PcKey")
        Else
            Trace.WriteLine("Could not load license keys from machine storage.")
        End If

        ' Runs on both branches, so IsValid reflects the freshly loaded PcKey, or the previous one
        ' when the read failed.
        UpdateProperties()
    End Sub

    ''' <summary>
    ''' Writes the current ActivationKey and PcKey to machine storage. Within this class only
    ''' Validate calls it, after the new PcKey has passed ValidatePcKey.
    ''' </summary>
    Private Sub SaveKeys()
        DefineProduct()
        Trace.WriteLine("Saving keys on machine storage.")

        _license.StoreKeys(ActivationKey, PcKey)
        Trace.WriteLine("Keys saved on machine storage.")
        ' Re-reads storage so the properties and IsValid end up reflecting what was actually
        ' persisted.
        LoadKeys()
    End Sub

#End Region

    ''' <summary>
    ''' Deletes the stored keys, blanks both key properties, then confirms the deletion by reloading
    ''' through KeysCleared. A failed delete and keys that are still readable afterwards both raise
    ''' the same LicenseException.
    ''' </summary>
    Private Sub ClearKeys()
        DefineProduct()
        Trace.WriteLine("Clearing keys from machine storage.")

        Try
            _license.DeleteKeys()

            ActivationKey = String.Empty
            PcKey = String.Empty
            Trace.WriteLine("Keys cleared.")
        Catch ex As Exception
            Throw New LicenseException("Could not clear license keys.")
        End Try

        If Not KeysCleared Then
            Throw New LicenseException("Could not clear license keys.")
        End If
    End Sub

    ''' <summary>
    ''' Reading this property has side effects: it calls LoadKeys, which overwrites ActivationKey
    ''' and PcKey with any keys still in storage and recomputes IsValid.
    ''' </summary>
    Private ReadOnly Property KeysCleared() As Boolean
        Get
            LoadKeys()

            ' And (not AndAlso) evaluates both sides. The result is True only when both keys are
            ' Nothing or empty; for example, an empty ActivationKey with a leftover PcKey gives
            ' False.
            Dim result As Boolean = String.IsNullOrEmpty(ActivationKey) And String.IsNullOrEmpty(PcKey)

            Return result
        End Get
    End Property

    ''' <summary>
    ''' Checks PcKey against ComputerId through QlmLicense and throws LicenseException when the
    ''' combined message and status reject it; it returns normally when they accept it.
    ''' UpdateProperties turns this outcome into IsValid.
    ''' </summary>
    Private Sub ValidatePcKey()

        Dim errorMessage As String = String.Empty
        Dim status As ELicenseStatus

        Dim [call] As Boolean = False
        Try
            ' The error message from ValidateLicenseEx (empty when there is none) and the status
            ' read right after it are combined by the checks below.
            errorMessage = _license.ValidateLicenseEx(PcKey, ComputerId)
            status = _license.GetStatus()
            [call] = True
        Catch ex As Exception
            Trace.WriteLine(ex.Message + Environment.NewLine + _
                ex.StackTrace)
            Throw New LicenseException("Exception when validating license: " + _
                ex.Message, ex)
        End Try

        If Not [call] Then
            Throw New LicenseException("Could not get license status.")
        End If

        ' With bit 4 of the status set, only an additional bit 64 causes a throw and the message
        ' alone is ignored; with bit 4 clear, any non-empty message throws. Example: status 68
        ' gives 68 And 4 = 4 and 68 And 64 = 64, so it throws; status 4 with a message passes;
        ' status 0 with a message throws.
        If (CInt(status) And 4) = 4 Then
            If (CInt(status) And 64) = 64 Then
                Throw New LicenseException(errorMessage)
            End If
        Else
            If Not String.IsNullOrEmpty(errorMessage) Then
                Throw New LicenseException(errorMessage)
            End If
        End If
    End Sub

#Region "User data"

    ''' <summary>
    ''' Copies CommunicationEncryptionKey into QlmLicense. Validate calls this before its server
    ''' steps, and ValidateActivationKey calls it before asking the server about the key.
    ''' </summary>
    Private Sub InitCommunication()
        _license.CommunicationEncryptionKey = CommunicationEncryptionKey
    End Sub

    ''' <summary>
    ''' Result of ParseUserDataResponse. Valid says whether the reply had a result and the user data
    ''' parsed, SwKeys holds the non-empty serials listed in that user data, and Message carries the
    ''' error text when Valid is False.
    ''' </summary>
    Friend Class UserData
        Friend Valid As Boolean = False
        Friend SwKeys As New List(Of String)
        Friend Message As String = String.Empty
    End Class

    ''' <summary>
    ''' Interprets a GetUserData call, where response is the server's reply document and retVal is
    ''' the user data XML. An error child of the reply root wins and its text becomes Message, and a
    ''' reply without a result child is also invalid. Only after that is retVal parsed. Example:
    ''' retVal
    ''' "&lt;u&gt;&lt;LicenseInfo&gt;&lt;SwKey&gt;A&lt;/SwKey&gt;&lt;SwKey/&gt;&lt;/LicenseInfo&gt;&lt;/u&gt;"
    ''' yields SwKeys = {"A"}.
    ''' </summary>
    Private Function ParseUserDataResponse(ByVal retVal As String, ByVal response As String) As UserData
        ' The empty namespace, so each name matches unprefixed elements only.
        Dim ns As XNamespace = XNamespace.Get("")
        Dim errorName As XName = ns.GetName("error")
        Dim resultName As XName = ns.GetName("result")
        Dim licenseInfoName As XName = ns.GetName("LicenseInfo")
        Dim swKeyName As XName = ns.GetName("SwKey")

        ' A malformed reply throws here instead of returning Valid = False; ActivateWithWebServer
        ' catches that and reports both raw strings.
        Dim doc As XDocument = XDocument.Parse(response)

        Dim result As New UserData()
        Dim errors As IEnumerable(Of XElement) = doc.Root.Elements(errorName)
        Dim results As IEnumerable(Of XElement) = doc.Root.Elements(resultName)

        If errors.Count > 0 Then
            result.Valid = False
            result.Message = errors(0).Value
            Return result
        End If

        If results.Count = 0 Then
            result.Valid = False
            result.Message = "Could not parse result. No errors found."
            Return result
        End If

        ' retVal is parsed only after the reply showed a result; a parse failure here is reported
        ' as Valid = False rather than thrown.
        Dim doc_UserData As XDocument
        Try
            doc_UserData = XDocument.Parse(retVal)
        Catch ex As Exception
            result.Valid = False
            result.Message = "Exception when parsing xml element from user data."
            Return result
        End Try
        result.Valid = True

        ' Elements(...).Elements(...) flattens across every LicenseInfo child of the root, so keys
        ' from several LicenseInfo blocks land in one list in document order.
        For Each element As XElement In doc_UserData.Root.Elements(licenseInfoName).Elements(swKeyName)
            If Not String.IsNullOrEmpty(element.Value) Then
                result.SwKeys.Add(element.Value)
            End If
        Next
        result.Message = String.Empty

        Return result
    End Function

    ''' <summary>
    ''' Builds a licenseArguments element with a UserData1 attribute that wraps the text in single
    ''' quotes with a space on either side; for "abc" the attribute value is " 'abc' ".
    ''' </summary>
    Private Function GetLicenseInfoUpdateFor(ByVal userData As String) As XElement
        Dim ns As XNamespace = XNamespace.Get("")
        Dim addDescentName As XName = ns.GetName("licenseArguments")
        Dim attributeName As XName = ns.GetName("UserData1")

        Dim attributeValue As String = " '" + userData.ToString() + "' "
        Dim result As XElement = New XElement(addDescentName)
        result.Add(New XAttribute(attributeName, attributeValue))
        ' Adding an empty string gives the element text content, so it serialises with a separate
        ' closing tag instead of as a self-closing element.
        result.Add("")

        Return result
    End Function

#End Region

#Region "Activate"

    ''' <summary>
    ''' Expect100Continue is a process-wide ServicePointManager setting, so it applies to every
    ''' later request that goes through ServicePointManager. It is re-applied right before each
    ''' server call so the current Disable100Continue value is used.
    ''' </summary>
    Private Sub Set100Continue()
        Dim value As Boolean = Not Disable100Continue
        System.Net.ServicePointManager.Expect100Continue = value
    End Sub

    ''' <summary>
    ''' Online activation. It fetches the user data stored for ActivationKey, requires that one of
    ''' its SwKeys matches this machine's registry serial, and only then asks the server to activate
    ''' this ComputerId. The returned PcKey is applied through UpdateProperties but not stored here;
    ''' Validate stores it after revalidating.
    ''' </summary>
    Private Sub ActivateWithWebServer()
        Trace.WriteLine("Validating with webserver")
        Dim success As Boolean

        Dim message As String
        Dim rawUserData As String
        Dim response As String = String.Empty
        Dim activationResult As QlmResult

        Dim user_Data As UserData
        Dim responseUser As String = String.Empty
        ' The return value is the user data, and responseUser receives the server's reply
        ' document; both go to ParseUserDataResponse.
        rawUserData = _license.GetUserData(ServerAddress, ActivationKey, responseUser)
        user_Data = Nothing

        ' Any parse exception becomes a LicenseException whose text includes both raw strings; the
        ' inner Try only guards the building of that text.
        Try
            user_Data = ParseUserDataResponse(rawUserData, responseUser)
        Catch ex As Exception
            Dim t As String = String.Empty
            Try
                Dim s As New StringBuilder()
                s.AppendLine("Could not parse user data.")
                s.AppendLine("RawUserData:")
                s.AppendLine(rawUserData)
                s.AppendLine("UserDataResponse")
                s.AppendLine(responseUser)
                t = s.ToString()
            Catch ex2 As Exception
                t = "Could not parse user data. User data variables not readable."
            End Try

            Throw New LicenseException(t, ex)
        End Try
        If Not user_Data.Valid Then
            Throw New LicenseException("Could not find valid user data.")
        End If

        ' Read only after the user data checks out, so a missing or short registry serial stops
        ' activation before any activation request is sent.
        Dim ss As String = String.Empty
        Try
            ss = Get16CharacterSolidWorksSerial()
        Catch ex As Exception
            Throw New LicenseException("Error when reading SolidWorks serial from registry.", ex)
        End Try
        success = False
        message = String.Empty
        activationResult = Nothing
        ' Stops at the first SwKey whose normalised form equals the local serial. A listed key
        ' shorter than 16 characters throws and aborts the loop, and a matching key that the
        ' server refuses throws at once without trying later keys.
        For Each element As String In user_Data.SwKeys
            Dim sn As String = Get16DigitSerialNumber(element)
            ' The comparison is exact and case-sensitive on the 16-character forms; for example,
            ' stored "1234 5678 9012 3456" matches registry "1234567890123456XY".
            If sn.Equals(ss) Then
                Set100Continue()
                _license.ActivateLicense(ServerAddress, ActivationKey, ComputerId, ComputerName, LicensingVersion, String.Empty, response)
                ' On success, Message holds the text of the first pckey element, which becomes the
                ' new PcKey below.
                activationResult = ParseActivationResponse(response)
                If Not activationResult.Success Then
                    Throw New LicenseException(activationResult.Message)
                Else
                    message = activationResult.Message
                    success = True
                    Exit For
                End If
            End If
        Next
        If Not success Then
            Throw New LicenseException("Activation code does not match SolidWorks serial key " + ss)
        End If
        ' Sets PcKey to the activated key when it is non-empty and recomputes IsValid.
        UpdateProperties(message)
    End Sub

    ''' <summary>
    ''' Public entry point. With a stored PcKey, only local validation runs. Without one, the
    ''' activation key is checked online, activated, its new PcKey validated and finally saved.
    ''' Every failure surfaces as a LicenseException whose inner exception is the cause; validation
    ''' and activation failures run EmergencyRelease first, but a failure while saving keys does
    ''' not.
    ''' </summary>
    Public Sub Validate()

        Set100Continue()
        Trace.WriteLine("Validating license...")

        Try
            DefineProduct()
        Catch ex As Exception
            Throw New LicenseException("Error defining product.", ex)
        End Try

        ' LoadKeys repeats DefineProduct and recomputes IsValid, so IsValid is current even if a
        ' later step throws.
        Try
            LoadKeys()
        Catch ex As Exception
            Throw New LicenseException("Error loading stored keys.", ex)
        End Try

        Try
            InitCommunication()
        Catch ex As Exception
            Throw New LicenseException("Error initializing web service communication.", ex)
        End Try

        ' A stored PcKey that fails here is not re-activated: the license is released and the call
        ' fails.
        If Not String.IsNullOrEmpty(PcKey) Then
            Try
                ValidatePcKey()
                Trace.WriteLine("PcKey was valid.")
            Catch ex As Exception
                EmergencyRelease()
                Throw New LicenseException("Error validating pc key (1).", ex)
            End Try
        Else

            ' Reached only when storage held no PcKey, so the activation key must be accepted by
            ' the server before activating.
            Try
                ValidateActivationKey()
            Catch ex As Exception
                EmergencyRelease()
                Throw New LicenseException("Error validating activation key.", ex)
            End Try

            ' ActivateWithWebServer sets PcKey in the properties only; it reaches storage through
            ' SaveKeys after the second ValidatePcKey.
            Try
                ActivateWithWebServer()
            Catch ex As Exception
                EmergencyRelease()
                Throw New LicenseException("Error activating on web server.", ex)
            End Try

            Try
                ValidatePcKey()
            Catch ex As Exception
                EmergencyRelease()
                Throw New LicenseException("Error validating pc key (2).", ex)
            End Try

            Try
                SaveKeys()
            Catch ex As Exception
                Throw New LicenseException("Error storing computer keys.", ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Calls Release but only traces its failures, so cleanup after a failed Validate never
    ''' replaces the original error the caller sees.
    ''' </summary>
    Private Sub EmergencyRelease()
        Try
            Release()
        Catch ex As Exception
            Trace.WriteLine(ex.Message)
            Trace.WriteLine(ex.StackTrace)
        End Try
    End Sub

#End Region

#Region "Release"

    ''' <summary>
    ''' Asks the server whether ActivationKey is valid. It throws LicenseException with the server's
    ''' message when ParseResponse reports failure, including when the reply cannot be parsed.
    ''' </summary>
    Private Sub ValidateActivationKey()
        DefineProduct()
        InitCommunication()

        Dim response As String = String.Empty
        Set100Continue()
        _license.IsLicenseKeyValid(ServerAddress, ActivationKey, response)
        Dim result As QlmResult = ParseResponse(response)

        If Not result.Success Then
            Throw New LicenseException(result.Message)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Turns an activation reply into a QlmResult: the first error text becomes a failure,
    ''' otherwise the first pckey text becomes a success, and otherwise a fixed failure message is
    ''' returned. A parse exception returns a failure carrying the exception's message instead of
    ''' throwing.
    ''' </summary>
    Private Function ParseActivationResponse(ByVal response As String) As QlmResult
        Dim ns As XNamespace = XNamespace.Get("")
        Dim errorName As XName = ns.GetName("error")
        Dim pcKeysName As XName = ns.GetName("pckey")
        Try
            Dim doc As XDocument = XDocument.Parse(response)
            Dim errors As IEnumerable(Of XElement) = doc.Root.Elements(errorName)
            Dim pcKeys As IEnumerable(Of XElement) = doc.Root.Elements(pcKeysName)
            If errors.Count > 0 Then
                Return New QlmResult(False, errors(0).Value)
            End If
            If pcKeys.Count = 0 Then
                Return New QlmResult(False, "Could not parse result. No errors found.")
            End If
            Return New QlmResult(True, pcKeys(0).Value)
        Catch ex As Exception
            Dim message As String = "An exception occured while parsing response:" + Environment.NewLine + ex.Message

            Return New QlmResult(False, ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Same shape as ParseActivationResponse but looks for result; used for the key-validity and
    ''' release replies. Example: "&lt;r&gt;&lt;result&gt;ok&lt;/result&gt;&lt;/r&gt;" gives success
    ''' with "ok", while
    ''' "&lt;r&gt;&lt;error&gt;bad&lt;/error&gt;&lt;result&gt;ok&lt;/result&gt;&lt;/r&gt;" gives
    ''' failure "bad" because errors are checked first.
    ''' </summary>
    Private Function ParseResponse(ByVal response As String) As QlmResult
        Dim ns As XNamespace = XNamespace.Get("")
        Dim errorName As XName = ns.GetName("error")
        Dim resultName As XName = ns.GetName("result")
        Try
            Dim doc As XDocument = XDocument.Parse(response)
            Dim errors As IEnumerable(Of XElement) = doc.Root.Elements(errorName)
            Dim results As IEnumerable(Of XElement) = doc.Root.Elements(resultName)
            If errors.Count > 0 Then
                Return New QlmResult(False, errors(0).Value)
            End If
            If results.Count = 0 Then
                Return New QlmResult(False, "Could not parse result. No errors found.")
            End If
            Return New QlmResult(True, results(0).Value)
        Catch ex As Exception
            Dim message As String = "An exception occured while parsing response:" + Environment.NewLine + ex.Message

            Return New QlmResult(False, ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Returns this computer's activation to the server. If the server rejects the activation key,
    ''' local keys are cleared and LicenseException is thrown without a release call. Otherwise the
    ''' key is captured, local keys are cleared, and only then is ReleaseLicense sent, so a failed
    ''' server release still leaves storage empty.
    ''' </summary>
    Public Sub Release()
        DefineProduct()
        LoadKeys()
        InitCommunication()

        Try
            ValidateActivationKey()
        Catch ex As Exception
            ClearKeys()
            UpdateProperties()
            Throw New LicenseException("Activation key is not valid. Cleared keys from computer storage.")
        End Try

        ' ClearKeys blanks ActivationKey, so the value that ReleaseLicense needs must be taken
        ' first.
        Dim releasedActivationKey As String = ActivationKey

        ClearKeys()

        Dim success As Boolean = False
        Dim releaseError As Exception = Nothing

        Dim response As String = String.Empty
        Set100Continue()
        _license.ReleaseLicense(ServerAddress, releasedActivationKey, ComputerId, response)
        Dim releaseResult As QlmResult = ParseResponse(response)
        If Not releaseResult.Success Then
            Throw New LicenseException(releaseResult.Message)
        End If
        ' Recomputes IsValid from the keys as they stand after clearing.
        UpdateProperties()
    End Sub

#Region "Status"

    ''' <summary>
    ''' Optionally replaces PcKey, then sets IsValid to whether ValidatePcKey accepted it; any
    ''' exception counts as invalid and is not rethrown. SetValue is called directly here, so this
    ''' must run on the object's dispatcher thread.
    ''' </summary>
    Private Sub UpdateProperties(Optional ByVal newPcKey As String = "")
        If Not String.IsNullOrEmpty(newPcKey) Then
            Me.PcKey = newPcKey
        End If
        Try
            ValidatePcKey()
            SetValue(IsValidProperty, True)
        Catch ex As Exception
            SetValue(IsValidProperty, False)
        End Try
    End Sub

    ''' <summary>
    ''' Read-only to callers; within this class only UpdateProperties changes the underlying value.
    ''' </summary>
    Public ReadOnly Property IsValid() As Boolean
        Get
            Return GetIsValid()
        End Get
    End Property

    Private Function GetIsValid() As Boolean
        If CheckAccess() Then
            Return CBool(GetValue(IsValidProperty))
        Else
            Return CBool(Dispatcher.Invoke(DispatcherPriority.Normal, New Func(Of Boolean)(AddressOf GetIsValid)))
        End If
    End Function

    Private Sub SetIsValid(ByVal value As Boolean)
        If CheckAccess() Then
            SetValue(IsValidProperty, value)
        Else
            Dispatcher.Invoke(DispatcherPriority.Normal, New Action(Of Boolean)(AddressOf SetIsValid), value)
        End If
    End Sub

    Public Shared ReadOnly IsValidProperty As DependencyProperty = DependencyProperty.Register("IsValid", GetType(Boolean), GetType(License), New FrameworkPropertyMetadata(Nothing))

#End Region

#Region "Notifications"

    ''' <summary>
    ''' Calls the base implementation first so WPF's own property-change handling still runs for
    ''' every property.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        If e.Property Is ActivationKeyProperty Then
        End If
    End Sub

#End Region
End Class
