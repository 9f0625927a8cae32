''' <summary>
''' Base for service groups. It holds the owning api and a PlatformUriBuilder fixed at construction,
''' either derived from the api's builder with a root path or supplied directly, as Passport does.
''' Subclasses extend the builder with WithPath per call.
''' </summary>
Public MustInherit Class PlatformWebServices

    Private _api As PlatformApi
    Private _uriBuilder As PlatformUriBuilder

    Protected Sub New(ByVal api As PlatformApi, ByVal rootPath As String)
        _api = api
        _uriBuilder = _api.UriBuilder.WithRootPath(rootPath)
    End Sub

    Protected Sub New(ByVal api As PlatformApi, ByVal uriBuilder As PlatformUriBuilder)
        _api = api
        _uriBuilder = uriBuilder
    End Sub

    Public ReadOnly Property Api As PlatformApi
        Get
            Return _api
        End Get
    End Property

    Public ReadOnly Property UriBuilder() As PlatformUriBuilder
        Get
            Return _uriBuilder
        End Get
    End Property

End Class
