Imports System.ComponentModel
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Library
Imports SolbeLia.Library.Application

''' <summary>
''' A small application over ApplicationBase: it offers the modes below, the settings and the
''' license the tests give it.
''' </summary>
Public Class TestApplication
    Inherits ApplicationBase

    Private ReadOnly _testSettings As IApplicationSettings
    Private ReadOnly _testLicense As ILicense

    Public Sub New(settings As IApplicationSettings, license As ILicense)
        MyBase.New(Nothing)
        _testSettings = settings
        _testLicense = license
        InitializeServices()
    End Sub

    Protected Overrides ReadOnly Property ApplicationName As String
        Get
            Return "TestApplication"
        End Get
    End Property

    Public Overrides Function CreateSettings() As IApplicationSettings
        Return _testSettings
    End Function

    Protected Overrides Function CreateLicense() As ILicense
        Return _testLicense
    End Function

    Protected Overrides Function CreatePresenter() As IApplicationPresenter
        Return New TestApplicationPresenter(Me)
    End Function

    Protected Overrides Function ResolveAvailableModes() As IApplicationModeDescriptor()
        Return {New ApplicationModeDescriptor(Me, GetType(HomeMode)), New ApplicationModeDescriptor(Me, GetType(SurveyMode))}
    End Function

End Class

<ModeAttribute>
Public Class SurveyMode
    Inherits Mode

    Public Sub New(application As IApplication)
        MyBase.New(application)
    End Sub
End Class

Public Class TestApplicationPresenter
    Inherits PresenterBase
    Implements IApplicationPresenter

    Private ReadOnly _application As IApplication

    Public Sub New(application As IApplication)
        MyBase.New(application)
        _application = application
    End Sub

    Public ReadOnly Property Application As IApplication Implements IApplicationPresenter.Application
        Get
            Return _application
        End Get
    End Property

    Public ReadOnly Property ApplicationMenu As IMenuItemPresenter Implements IApplicationPresenter.ApplicationMenu
    Public ReadOnly Property QuickAccessMenu As IMenuItemPresenter Implements IApplicationPresenter.QuickAccessMenu
    Public ReadOnly Property CommandTabs As IMenuItemPresenter Implements IApplicationPresenter.CommandTabs
    Public ReadOnly Property ActiveModePresenter As IPresenter Implements IApplicationPresenter.ActiveModePresenter
End Class

''' <summary>
''' Settings held in memory.
''' </summary>
Public Class TestSettings
    Implements IApplicationSettings

    Public Property LicenseSource As LicenseSource Implements IApplicationSettings.LicenseSource
    Public Property LicenseFileDirectoryName As String Implements IApplicationSettings.LicenseFileDirectoryName
    Public Property ActivationTimeout As Integer Implements IApplicationSettings.ActivationTimeout
    Public Property ActivationServerUri As Uri Implements IApplicationSettings.ActivationServerUri
    Public Property ActivationCode As String Implements IApplicationSettings.ActivationCode
    Public Property LicenseManagerPort As Integer Implements IApplicationSettings.LicenseManagerPort
    Public Property LicenseManagerHostName As String Implements IApplicationSettings.LicenseManagerHostName
    Public Property LicenseManagerHostId As String Implements IApplicationSettings.LicenseManagerHostId
    Public Property MainUserInterfaceWidth As Double Implements IApplicationSettings.MainUserInterfaceWidth
    Public Property MainUserInterfaceHeight As Double Implements IApplicationSettings.MainUserInterfaceHeight
    Public Property MainUserInterfaceTop As Double Implements IApplicationSettings.MainUserInterfaceTop
    Public Property MainUserInterfaceLeft As Double Implements IApplicationSettings.MainUserInterfaceLeft
    Public Property Language As String Implements IApplicationSettings.Language
    Public Property Theme As String Implements IApplicationSettings.Theme
    Public Property ShowProfileOptions As Boolean Implements IApplicationSettings.ShowProfileOptions

    Private ReadOnly _sources As New Dictionary(Of String, LicenseSource)
    Private ReadOnly _codes As New Dictionary(Of String, String)

    Default Public Property LicenseSourceFor(licensedApplicationName As String) As LicenseSource Implements IApplicationSettings.LicenseSourceFor
        Get
            Dim value As LicenseSource = LicenseSource
            _sources.TryGetValue(licensedApplicationName, value)
            Return value
        End Get
        Set(value As LicenseSource)
            _sources(licensedApplicationName) = value
        End Set
    End Property

    Public Property ActivationCodeFor(licensedApplicationName As String) As String Implements IApplicationSettings.ActivationCodeFor
        Get
            Dim value As String = ActivationCode
            _codes.TryGetValue(licensedApplicationName, value)
            Return value
        End Get
        Set(value As String)
            _codes(licensedApplicationName) = value
        End Set
    End Property

    Public Sub Save() Implements IApplicationSettings.Save
    End Sub
End Class

''' <summary>
''' A license whose validity the test sets.
''' </summary>
Public Class TestLicense
    Implements ILicense

    Private _isValid As Boolean

    Public Property IsValid As Boolean Implements ILicense.IsValid
        Get
            Return _isValid
        End Get
        Set(value As Boolean)
            _isValid = value
            RaiseEvent IsValidChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Event InvalidLicenseWarning As EventHandler(Of InvalidLicenseWarningEventArgs) Implements ILicense.InvalidLicenseWarning
    Public Event IsValidChanged As EventHandler Implements ILicense.IsValidChanged
    Public Event LicenseTypeChanged As EventHandler(Of LicenseTypeChangedEventArgs) Implements ILicense.LicenseTypeChanged
    Public Event RequestActivating As EventHandler(Of RequestActivatingLicenseEventArgs) Implements ILicense.RequestActivating

    Public Sub Checkout() Implements ILicense.Checkout
    End Sub
    Public Sub Checkin() Implements ILicense.Checkin
    End Sub
    Public Sub Refresh() Implements ILicense.Refresh
    End Sub
    Public Sub Roam(days As Integer) Implements ILicense.Roam
    End Sub
    Public Sub ReturnRoaming(force As Boolean) Implements ILicense.ReturnRoaming
    End Sub
    Public Sub Activate(activationKey As String) Implements ILicense.Activate
    End Sub
    Public Sub Release() Implements ILicense.Release
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

    Public ReadOnly Property ProductName As String = "TestApplication" Implements ILicense.ProductName
    Public ReadOnly Property LicenseType As LicenseType Implements ILicense.LicenseType
    Public ReadOnly Property RequestedVersion As Version = New Version(1, 0) Implements ILicense.RequestedVersion
    Public ReadOnly Property LicensedVersion As Version Implements ILicense.LicensedVersion
    Public ReadOnly Property Manager As ILicenseManager Implements ILicense.Manager
    Public ReadOnly Property IsPermanent As Boolean Implements ILicense.IsPermanent
    Public ReadOnly Property ExpirationDate As Date? Implements ILicense.ExpirationDate
    Public ReadOnly Property LicenseOptions As IDictionary(Of String, String) Implements ILicense.LicenseOptions
End Class
