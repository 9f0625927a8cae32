Imports System.IO
Imports Microsoft.Win32
Imports SolbeLia.Interfaces.Security

''' <summary>
''' The implementation for wrapping the licensing implementation works.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.Guid("2DD1C8F5-2D53-449E-A8CA-9AC3BEA82A2A")>
Public Class LicenseWrapper

    Implements ILicenseWrapper

#Region " Constants "

#End Region

#Region " Fields "

    Private _productName As String
    Private _licenseDirectoryName As String
    Private _activationServerUri As Uri

    Private _licenseManager As ILicenseManager
    Private _license As ILicense

    ''' <summary>
    ''' Written only when Initialize fails.
    ''' </summary>
    Private _message As String = String.Empty

#End Region

#Region " Constructors/Destructors "

#End Region

#Region " Properties "

    Public ReadOnly Property ProductName As String
        Get
            Return _productName
        End Get
    End Property

    Public ReadOnly Property LicenseDirectoryName As String

        Get
            Return _licenseDirectoryName
        End Get

    End Property

    Public ReadOnly Property ActivationServerUrl As Uri

        Get
            Return _activationServerUri
        End Get

    End Property

    <CLSCompliant(False)>
    Public ReadOnly Property LicenseManager As ILicenseManager

        Get
            Return _licenseManager
        End Get

    End Property

    <CLSCompliant(False)>
    Public ReadOnly Property License As ILicense

        Get
            Return _license
        End Get

    End Property

    Public ReadOnly Property IsLicenseValid As Boolean Implements ILicenseWrapper.IsLicenseValid

        Get
            ' Before Initialize, or after Terminate or a failed checkout, there is no license
            ' and this reports False.
            If _license Is Nothing Then
                Return False
            End If

            Return _license.IsValid

        End Get

    End Property

    ''' <summary>
    ''' Disposes the license before the manager that issued it. Both fields are reset to
    ''' Nothing, so a second call does nothing and the properties fall back to False or empty.
    ''' </summary>
    Public Sub Terminate() Implements ILicenseWrapper.Terminate

        If _license IsNot Nothing Then
            _license.Dispose()
        End If
        _license = Nothing

        If _licenseManager IsNot Nothing Then
            _licenseManager.Dispose()
        End If
        _licenseManager = Nothing
    End Sub

    Public Function Initialize(productName As String) As Boolean Implements ILicenseWrapper.Initialize

        ' Argument, registry, URI, directory and checkout errors are all caught here, so COM
        ' callers only ever see a False result.
        Try
            ' Initialize the product name.
            If String.IsNullOrEmpty(productName) Then
                Throw New ArgumentException("Product name is null or empty.")
            End If
            _productName = productName

            ' Read the registry.
            ReadRegistry()

            ' Initialize the license manager.
            InitializeLicenseManager()

            ' Check out the license.
            CheckoutLicense()
        Catch ex As Exception
            ' Keeps the exception type name, e.g. "DirectoryNotFoundException: License file
            ' directory is not found: C:\Lic".
            _message = String.Format("{0}: {1}", ex.GetType().Name, ex.Message)
            Return False
        End Try

        Return True

    End Function

    Public ReadOnly Property Message As String Implements ILicenseWrapper.Message
        Get
            Return _message
        End Get
    End Property

    Public ReadOnly Property InstalledVersion As String Implements ILicenseWrapper.InstalledVersion

        Get
            ' Return empty string if license is Nothing.
            If _license Is Nothing Then
                Return String.Empty
            End If

            Return _license.RequestedVersion.ToString(2)

        End Get

    End Property

    Public ReadOnly Property LicensedVersion As String Implements ILicenseWrapper.LicensedVersion

        Get
            ' Return empty string if license is Nothing.
            If _license Is Nothing Then
                Return String.Empty
            End If

            ' Return empty string if the licensed version is Nothing.
            If _license.LicensedVersion Is Nothing Then
                Return String.Empty
            End If

            Return _license.LicensedVersion.ToString(2)

        End Get

    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Reads the current user's hive only, with the key opened read-only; the key path includes
    ''' the product name passed to Initialize.
    ''' </summary>
    Private Sub ReadRegistry()

        Dim registryMainKeyName As String = String.Format("Software\Garneria Software\{0}\Security", _productName)
        Using registryMainKey As RegistryKey = Registry.CurrentUser.OpenSubKey(registryMainKeyName, False)

            If registryMainKey Is Nothing Then
                Throw New InvalidRegistrySettingsException("Registry key for security settings is not found.")
            End If

            ' Read license file directory name from the registry from the key defined by GarneRia standard.
            _licenseDirectoryName = CStr(registryMainKey.GetValue("LicenseFileDirectoryName"))

            ' Read activation server URL name from the registry from the key defined by GarneRia standard.
            Dim activationServerUrlName As String = CStr(registryMainKey.GetValue("ActivationServerUrl"))
            If String.IsNullOrEmpty(activationServerUrlName) Then
                Throw New InvalidRegistrySettingsException("Activation server URL is not defined in registry.")
            End If
            ' A malformed value throws UriFormatException here, which Initialize turns into a
            ' False result.
            _activationServerUri = New Uri(activationServerUrlName)

        End Using

        ' Validation.
        If String.IsNullOrEmpty(_licenseDirectoryName) Then
            Throw New InvalidRegistrySettingsException("License file directory is not defined in registry.")
        End If

    End Sub

    Private Sub InitializeLicenseManager()

        ' Checked before the manager is created, so no manager exists when the folder is
        ' missing.
        If Not Directory.Exists(_licenseDirectoryName) Then
            Throw New DirectoryNotFoundException("License file directory is not found: " & _licenseDirectoryName)
        End If

        _licenseManager = New SolbeLia.Security.RepriseImplementation.LicenseManager()
        _licenseManager.Initialize(_licenseDirectoryName, _activationServerUri)

    End Sub

    Private Sub CheckoutLicense()

        Try
            ' Get the license checkout.
            _license = _licenseManager.GetLicense(_productName, My.Application.Info.Version, 1)
            _license.Checkout()
        Catch ex As Exception
            ' Releases any license and manager already created, so a failed Initialize leaves
            ' IsLicenseValid False and the version properties empty.
            Terminate()
            ' Throw without an argument keeps the original stack trace for the handler in
            ' Initialize.
            Throw
        End Try

    End Sub


#End Region


#Region " License state and operations "

    ''' <summary>
    ''' The host id of this machine as the license manager reports it. Without a manager, after a
    ''' failed Initialize, a manager is opened on the registry settings just to read it.
    ''' </summary>
    Public ReadOnly Property HostId As String
        Get
            If _licenseManager IsNot Nothing Then Return _licenseManager.HostId
            Using manager As New SolbeLia.Security.RepriseImplementation.LicenseManager()
                manager.Initialize(_licenseDirectoryName, _activationServerUri)
                Return manager.HostId
            End Using
        End Get
    End Property

    Public ReadOnly Property IsRoaming As Boolean
        Get
            Return _license IsNot Nothing AndAlso _license.LicenseType = LicenseType.Roaming
        End Get
    End Property

    Public ReadOnly Property ExpirationDate As Date?
        Get
            If _license Is Nothing Then Return Nothing
            Return _license.ExpirationDate
        End Get
    End Property

    ''' <summary>
    ''' The license type by the names the activation providers use: a local license file is
    ''' NodeLocked, a license from a license server is Floating. Invalid when there is no license.
    ''' </summary>
    Public ReadOnly Property LicenseTypeString As String
        Get
            If _license Is Nothing Then Return LicenseType.Invalid.ToString()
            Select Case _license.LicenseType
                Case LicenseType.Local
                    Return LicenseType.NodeLocked.ToString()
                Case LicenseType.Network
                    Return LicenseType.Floating.ToString()
                Case Else
                    Return _license.LicenseType.ToString()
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Starts again from the registry settings, so changed settings and license files are read.
    ''' </summary>
    Public Sub UpdateLicense()
        Terminate()
        Initialize(_productName)
    End Sub

    Public Sub Release()
        If _license Is Nothing Then Throw New ReleaseFailedException(_message)
        _license.Release()
    End Sub

    Public Sub Roam(days As Integer)
        If _license Is Nothing Then Throw New RoamingFailedException(_message)
        _license.Roam(days)
    End Sub

    Public Sub ReturnRoaming()
        If _license Is Nothing Then Throw New RoamingFailedException(_message)
        _license.ReturnRoaming(False)
    End Sub

#End Region

End Class
