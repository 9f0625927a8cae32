' Plugs the Sovelia Connector into the host application: it names the licence and application,
' checks licensing, and adds its mode to the set of implemented modes. Initialize subscribes to
' the application's ModeActivated event and Terminate removes the same handler. These calls must
' be paired, or the application keeps the handler alive after the extension ends. While
' subscribed, every mode activation posts a notification naming the newly active mode.
Imports SolbeLia.ObveVik.SoveliaConnector
Imports SolbeLia.ObveVik.SoveliaConnector.Modes
Imports SolbeLia
Imports SolbeLia.Library.Application

Public Class SoveliaConnectorExtension
    Inherits SolbeLia.Library.Application.ApplicationExtension

    Public Sub New(ByVal app As SolbeLia.Library.Application.ApplicationBase)
        MyBase.New(app)
    End Sub

    Public Overrides Sub Initialize()
        MyBase.Initialize()
        AddHandler Me.Application.ModeActivated, AddressOf ApplicationModeChanged
    End Sub

    Public Overrides Sub Terminate()
        RemoveHandler Me.Application.ModeActivated, AddressOf ApplicationModeChanged
        MyBase.Terminate()
    End Sub

    Private Sub ApplicationModeChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' The notification is only posted when the presenter is an ApplicationPresenter; with any
        ' other presenter the event is ignored.
        Dim applicationPresenter = TryCast(Me.Application.Presenter, ApplicationPresenter)
        If (applicationPresenter IsNot Nothing) Then
            Dim m = Me.Application.ActiveMode
            applicationPresenter.Notifications.Notify(String.Format("Sovelia Connecor says: application mode changed to {0}", m.Name), Nothing)
        End If
    End Sub

#Region "Modes"

    ''' <summary>
    ''' Asks the licence the application holds for this extension, else the application's own
    ''' licence.
    ''' </summary>
    Public Overrides ReadOnly Property IsLicensed() As Boolean
        Get
            ' If takes the extension-specific licence when it is not Nothing, else the application
            ' licence; either may be Nothing, which the next line treats as unlicensed.
            Dim license = If(Me.Application.GetLicenseFor(LicenseName), Me.Application.License)
            Return license IsNot Nothing AndAlso license.IsValid
        End Get
    End Property

    Public Overrides ReadOnly Property LicenseName() As String
        Get
            ' This key is what IsLicensed passes to GetLicenseFor.
            Return "soveliaconnector"
        End Get
    End Property

    Public Overrides ReadOnly Property ApplicationName() As String
        Get
            Return "Sovelia Connector"
        End Get
    End Property

    Protected Overrides Sub OnLicenseStatusChanged(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.OnLicenseStatusChanged(sender, e)
    End Sub

    Public Overrides Function GetImplementedModes() As IDictionary(Of Type, Interfaces.Application.IApplicationModeDescriptor)
        Dim result = MyBase.GetImplementedModes()
        ' The key is the section type, while the value is the descriptor whose ModeType is
        ' SoveliaConnectorMode. First throws if no such descriptor is available, and Add throws if
        ' the base result already holds the key.
        result.Add(GetType(SoveliaConnectorModeSection), Me.Application.AvailableModes.First(Function(d) d.ModeType Is GetType(SoveliaConnectorMode)))
        Return result
    End Function

#End Region

End Class
