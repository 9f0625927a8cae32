Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Settings
Imports SolbeLia.Security.Licenses

''' <summary>
''' The mode a SoveliaConnectorModeSection configures: it logs in to the Sovelia server the section
''' names, then creates new items or searches existing ones and edits their fields basket by basket.
''' Without a valid Sovelia Connector licence it shows the licence error only.
''' </summary>
<Mode(GetType(SoveliaConnectorModeSection))>
Public Class SoveliaConnectorMode
    Inherits DocumentManagerMode

    ''' <summary>
    ''' The device type the login reports to the server.
    ''' </summary>
    Private Const DeviceType As String = "SolidWorks"

    Private _modeSection As SoveliaConnectorModeSection
    Private _connector As Global.SolbeLia.SoveliaConnector.SoveliaConnector

    Public Sub New(application As IApplication)
        MyBase.New(application)
    End Sub

    Public Overrides ReadOnly Property ModeSection As ModeSection
        Get
            Return _modeSection
        End Get
    End Property

    ''' <summary>
    ''' The connection to the server; Nothing until the mode is activated with a licence.
    ''' </summary>
    Public ReadOnly Property Connector As Global.SolbeLia.SoveliaConnector.SoveliaConnector
        Get
            Return _connector
        End Get
    End Property

    ''' <summary>
    ''' The Sovelia Connector extension's licence rule; it reads only the application's licences, so
    ''' an extension made here answers as the loaded one does.
    ''' </summary>
    Public ReadOnly Property IsLicensed As Boolean
        Get
            Return New SoveliaConnectorExtension(Application).IsLicensed
        End Get
    End Property

    ''' <summary>
    ''' The first parameter must be this mode's SoveliaConnectorModeSection; the rest reach the base.
    ''' </summary>
    Public Overrides Sub Activate(parameters() As Object)
        Dim params As New Queue(Of Object)(parameters)
        _modeSection = CType(params.Dequeue(), SoveliaConnectorModeSection)
        MyBase.Activate(params.ToArray())
    End Sub

    ''' <summary>
    ''' Reads the saved user, password and session of this mode section and shows the login.
    ''' </summary>
    Public Overrides Sub Activate()
        MyBase.Activate()
        If Not IsLicensed Then
            Show(New SoftwareErrorPresenter(Me, New LicenseException("Sovelia Connector is not licensed.")))
            Return
        End If
        Connect()
    End Sub

    ''' <summary>
    ''' Connects to the section's server with the saved settings and shows the login; Activate calls
    ''' it once the licence is found valid.
    ''' </summary>
    Friend Sub Connect()
        Execute(Sub()
                    _connector = New Global.SolbeLia.SoveliaConnector.SoveliaConnector(_modeSection.CacheFolder, Application.Settings, New Uri(_modeSection.BaseAddress), _modeSection.Id, DeviceType)
                    _connector.ReadSettings()
                    Show(New LoginPresenter(Me))
                End Sub)
    End Sub

    ''' <summary>
    ''' Logs in with the given user and password; on success they are kept in the settings and the
    ''' mode goes on to create a new item.
    ''' </summary>
    Friend Function LogIn(username As String, password As String) As Boolean
        _connector.Username = username
        _connector.Password = password
        If Not _connector.LogIn() Then Return False
        _connector.SaveSettings()
        Show(New CreateNewItemPresenter(Me))
        Return True
    End Function

    ''' <summary>
    ''' Makes the presenter the mode's presenter and disposes the one before it.
    ''' </summary>
    Friend Sub Show(presenter As SoveliaConnectorModePresenter)
        Dim previous = Me.Presenter
        Me.Presenter = presenter
        If previous IsNot Nothing Then previous.Dispose()
    End Sub

    ''' <summary>
    ''' Runs the action; an exception it throws is shown in the mode.
    ''' </summary>
    Friend Sub Execute(action As Action)
        Try
            action.Invoke()
        Catch ex As Exception
            Show(New SoftwareErrorPresenter(Me, ex))
        End Try
    End Sub

End Class
