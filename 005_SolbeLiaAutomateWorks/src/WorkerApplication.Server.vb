Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

Partial Public Class WorkerApplication

    Private _serverInfo As AWServerInfo

    ''' <summary>
    ''' The AutomateWorks server of the worker settings, with the remembered credentials.
    ''' </summary>
    Public ReadOnly Property ServerInfo As AWServerInfo
        Get
            Return _serverInfo
        End Get
    End Property

    Public Overrides Function CreateSettings() As IApplicationSettings
        Dim settings As New WorkerSettings With {.RegistryKeyName = RegistryKeyName}
        settings.ReadFromRegistry()
        Return settings
    End Function

    Protected Overrides Function CreatePresenter() As IApplicationPresenter
        Return New WorkerApplicationPresenter(Me)
    End Function

    Protected Overrides Function CreateUsageRecorder() As UsageRecorder
        Return New WorkerUsageRecorder()
    End Function

    Public Overrides Sub InitializeServices()
        MyBase.InitializeServices()
        Dim settings = DirectCast(Me.Settings, WorkerSettings)
        _serverInfo = New AWServerInfo() With {.RequestTimeout = settings.RequestTimeout}
        If Not String.IsNullOrEmpty(settings.AWServerUrl) Then _serverInfo.BaseAddress = New Uri(settings.AWServerUrl)
        If settings.RememberCredentials AndAlso Not String.IsNullOrEmpty(settings.UserName) Then
            _serverInfo.Username = Encryption.ToSecureString(settings.UserName)
            _serverInfo.Password = settings.Password
        End If
    End Sub

End Class
