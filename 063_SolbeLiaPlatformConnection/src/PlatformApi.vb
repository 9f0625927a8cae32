' Holds the connection to one platform tenant: a single HttpClient whose handler shares a cookie
' container and does not follow redirects, plus URL builders made from the tenant, region, server
' and an optional override address. The service wrappers (Modeler, Application, RelNav, Passport)
' are created with a reference back to this object. The Friend helpers GetObject, PutObject and
' PostObject each take a PlatformUriBuilder, send one request on the shared client, and convert
' JSON with Newtonsoft.Json. Login and Logout hand off to a credentials object, and the base
' credentials add a SecurityContext default header to the shared client. A 401 reply from any
' helper becomes an UnauthorizedAccessException.
Imports System.Net.Http
Imports Newtonsoft.Json

Public Class PlatformApi

    Private _cookies As System.Net.CookieContainer
    Private _httpClient As System.Net.Http.HttpClient
    Private _passport As Passport
    Private _relNav As RelNav
    Private _serverDependant As String
    Private _region As String
    Private _tenantId As String
    Private _serverUrl As String
    Private _uriBuilder As PlatformUriBuilder
    Private _modeler As ModelerWebServices
    Private _application As ApplicationWebServices


    ''' <param name="serverUrl">Optional address that takes the place of the platform's hosts in every URL.</param>
    Public Sub New(ByVal tenantId As String, ByVal region As String, ByVal serverDependant As String, Optional ByVal serverUrl As String = Nothing)
        _serverDependant = serverDependant
        ' A server given as an address (a profile's Server setting "http://host:port") is that address.
        If serverUrl Is Nothing AndAlso serverDependant IsNot Nothing AndAlso serverDependant.Contains("://") Then serverUrl = serverDependant
        _serverUrl = serverUrl
        _region = region
        ' tenantId must not be Nothing, or ToUpper throws. The default builder on the next line
        ' gets tenantId as passed, while CreateUriBuilderFor uses this uppercased copy.
        _tenantId = tenantId.ToUpper()
        _uriBuilder = New PlatformUriBuilder("https", tenantId, region, serverDependant, "space", "-", serverUrl)

        _modeler = New ModelerWebServices(Me)
        _application = New ApplicationWebServices(Me)

        _relNav = New RelNav(Me)
        _passport = New Passport(Me)

        _cookies = New System.Net.CookieContainer()
        ' With redirects off, a 3xx reply reaches the helpers unchanged, so GetObject returns
        ' Nothing for it. Cookies that any reply sets are sent again on later requests through
        ' this client.
        Dim handler As New System.Net.Http.HttpClientHandler() With {.CookieContainer = _cookies, .AllowAutoRedirect = False}
        _httpClient = New System.Net.Http.HttpClient(handler)


    End Sub
    Friend ReadOnly Property Cookies As System.Net.CookieContainer
        Get
            Return _cookies
        End Get
    End Property
    Public ReadOnly Property HttpClient As System.Net.Http.HttpClient
        Get
            Return _httpClient
        End Get
    End Property
    Public ReadOnly Property Passport() As Passport
        Get
            Return _passport
        End Get
    End Property
    Public ReadOnly Property RelNav As RelNav
        Get
            Return _relNav
        End Get
    End Property
    Public ReadOnly Property ServerDependant() As String
        Get
            Return _serverDependant
        End Get
    End Property
    Public ReadOnly Property Region As String
        Get
            Return _region
        End Get
    End Property
    Public ReadOnly Property TenantId As String
        Get
            Return _tenantId
        End Get
    End Property
    Public ReadOnly Property UriBuilder As PlatformUriBuilder
        Get
            Return _uriBuilder
        End Get
    End Property
    ''' <summary>
    ''' Builds a URL for another service with the same scheme, tenant, region, server and override
    ''' as the client. For example, CreateUriBuilderFor("space") matches the default builder except
    ''' for the tenant's case.
    ''' </summary>
    Friend Function CreateUriBuilderFor(ByVal service As String, Optional ByVal serviceSeparator As String = "-") As PlatformUriBuilder
        Return New PlatformUriBuilder("https", _tenantId, _region, _serverDependant, service, serviceSeparator, _serverUrl)
    End Function


    Public ReadOnly Property Modeler() As ModelerWebServices
        Get
            Return _modeler
        End Get
    End Property

    Public ReadOnly Property Application() As ApplicationWebServices
        Get
            Return _application
        End Get
    End Property

    ''' <summary>
    ''' Login must finish before calls that rely on the header or cookies it sets on the shared
    ''' client.
    ''' </summary>
    Public Async Function Login(ByVal credentials As PlatformCredentials) As Task
        Await credentials.DoLogin(Me)
    End Function
    Public Async Function Logout(ByVal credentials As PlatformCredentials) As Task
        Await credentials.DoLogout(Me)
    End Function


    ' service and relnav functions
    Friend Async Function GetObject(Of T)(ByVal url As PlatformUriBuilder) As Task(Of T)
        Dim response As System.Net.Http.HttpResponseMessage
        Dim json As String

        ' 401 throws, 200 deserializes the body into T, and any other status reads the body and
        ' returns Nothing, which is the default value when T is a value type.
        Dim uri As String = url.BuildUrl
        Dim task As Task(Of System.Net.Http.HttpResponseMessage) = _httpClient.GetAsync(uri)
        response = Await task
        If response.StatusCode = System.Net.HttpStatusCode.Unauthorized Then
            Throw New UnauthorizedAccessException(String.Format("Unauthorized access to {0}.", uri))
        End If
        If response.StatusCode = System.Net.HttpStatusCode.OK Then
            json = Await response.Content.ReadAsStringAsync()
            Return JsonConvert.DeserializeObject(Of T)(json)
        Else
            json = Await response.Content.ReadAsStringAsync()
            Return Nothing
        End If


    End Function

    Friend Async Function PutObject(Of TPayload, TResult)(ByVal url As PlatformUriBuilder, ByVal data As TPayload) As Task(Of TResult)

        Dim uri As String = url.BuildUrl
        Dim strContent As StringContent = Nothing
        ' When data is Nothing, no content is attached and the PUT is sent with an empty body.
        If Not data Is Nothing Then
            strContent = New StringContent(JsonConvert.SerializeObject(data), System.Text.Encoding.UTF8, "application/json")
        End If
        Dim task1 As Task(Of HttpResponseMessage) = Me._httpClient.PutAsync(uri, strContent)
        Dim response As HttpResponseMessage = Await task1

        ' The body is read before the status check. Except for 401, every status, including
        ' errors, is deserialized into TResult.
        Dim json As String = Await response.Content.ReadAsStringAsync()
        If response.StatusCode = System.Net.HttpStatusCode.Unauthorized Then
            Throw New UnauthorizedAccessException(String.Format("Unauthorized access to {0}.", uri))
        End If
        Return JsonConvert.DeserializeObject(Of TResult)(json)

    End Function

    Friend Async Function PostObject(Of TPayload, TResult)(ByVal url As PlatformUriBuilder, ByVal data As TPayload) As Task(Of TResult)
        Dim uri As String = url.BuildUrl
        Dim strContent As StringContent = Nothing
        ' As in PutObject, data that is Nothing sends the POST without content.
        If Not data Is Nothing Then
            strContent = New StringContent(JsonConvert.SerializeObject(data), System.Text.Encoding.UTF8, "application/json")
        End If

        Dim task As Task(Of System.Net.Http.HttpResponseMessage) = _httpClient.PostAsync(uri, strContent)
        Dim response As System.Net.Http.HttpResponseMessage = Await task

        If response.StatusCode = System.Net.HttpStatusCode.Unauthorized Then
            Throw New UnauthorizedAccessException(String.Format("Unauthorized access to {0}.", uri))
        End If

        ' Only 401 is singled out. Any other status, including errors, is deserialized into
        ' TResult the same way as a success.
        Dim json As String = Await response.Content.ReadAsStringAsync()
        Return JsonConvert.DeserializeObject(Of TResult)(json)


    End Function

End Class
