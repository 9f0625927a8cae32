' Builds platform URLs from a host part and optional path segments plus a query string. The host
' comes from an explicit server URL when given, otherwise from schema, tenant, region, separator,
' service and server part. Each With method copies the builder through the private copy
' constructor and changes one segment, so a base builder can branch into many URLs without being
' altered. BuildUrl joins host, root path, corpus, corpus:type, object id, path and query in that
' fixed order.
Imports System.Text
Imports System.Web

Public Class PlatformUriBuilder
    Private Sub New(parent As PlatformUriBuilder)
        _Service = parent.Service
        Me.Prefix = parent.Prefix
        _Region = parent.Region
        _Schema = parent.Schema
        _TenantId = parent.TenantId
        _ServerDependant = parent.ServerDependant
        Me.Corpus = parent.Corpus
        Me.Type = parent.Type
        Me.Path = parent.Path
        Me.RootPath = parent.RootPath
        Me.ObjectId = parent.ObjectId
        _ServiceSeparator = parent.ServiceSeparator
        _ServerUrl = parent.ServerUrl
        ' Re-parses the parent's encoded query, so the copy gets its own collection and adding
        ' parameters to one builder's Query leaves the other unchanged.
        _query = HttpUtility.ParseQueryString(parent.Query.ToString())
    End Sub

    Public Sub New(schema As String, tenantId As String, region As String, serverDependant As String, service As String, Optional serviceSeparator As String = "-", Optional serverUrl As String = Nothing)
        _Service = service
        _ServerUrl = serverUrl
        _Region = region
        _Schema = schema
        _TenantId = tenantId
        _ServerDependant = serverDependant
        _ServiceSeparator = serviceSeparator
        _query = HttpUtility.ParseQueryString(String.Empty)
    End Sub

    ''' <summary>
    ''' TenantId and ServerUrl stay unset here, so BuildUrl uses the host form without a tenant, and
    ''' ServiceSeparator keeps its "-" initializer.
    ''' </summary>
    Public Sub New(schema As String, region As String, serverDependant As String, service As String)
        _Schema = schema
        _Region = region
        _Service = service
        _ServerDependant = serverDependant
        _query = HttpUtility.ParseQueryString(String.Empty)
    End Sub


    Public ReadOnly Property Schema As String

    Public ReadOnly Property Region As String

    Public ReadOnly Property Service As String

    Public ReadOnly Property TenantId As String
    Public ReadOnly Property ServerDependant As String
    ''' <summary>
    ''' Joins region and service in the host, e.g. region "eu", separator "-", service "api" gives
    ''' "eu-api".
    ''' </summary>
    Public ReadOnly Property ServiceSeparator As String = "-"
    ''' <summary>
    ''' When set (for example "http://127.0.0.1:8080"), BuildUrl starts with it in place of the schema and
    ''' the tenant, region, service and server host.
    ''' </summary>
    Public ReadOnly Property ServerUrl As String

    Public Property Corpus As String
    Public Property Type As String
    Public Property Path As String
    Public Property ObjectId As String
    Public Property RootPath As String
    Public Property Prefix As String

    ''' <summary>
    ''' Returns a changed copy and leaves this builder as it was; the With methods below follow the
    ''' same pattern.
    ''' </summary>
    Public Function WithPrefix(prefix As String) As PlatformUriBuilder
        Dim s As New PlatformUriBuilder(Me)
        s.Prefix = prefix
        Return s
    End Function

    Public Function WithRootPath(rootPath As String) As PlatformUriBuilder
        Dim s As New PlatformUriBuilder(Me)
        s.RootPath = rootPath
        Return s
    End Function

    Public Function WithPath(path As String) As PlatformUriBuilder
        Dim s As New PlatformUriBuilder(Me)
        s.Path = path
        Return s
    End Function

    Public Function WithCorpus(corpus As String) As PlatformUriBuilder
        Dim s As New PlatformUriBuilder(Me)
        s.Corpus = corpus
        Return s
    End Function

    Public Function WithType(type As String) As PlatformUriBuilder
        Dim s As New PlatformUriBuilder(Me)
        s.Type = type
        Return s
    End Function

    Public Function WithObjectId(objectId As String) As PlatformUriBuilder
        Dim s As New PlatformUriBuilder(Me)
        s.ObjectId = objectId
        Return s
    End Function

    Public Function BuildUrl() As String
        Dim url As New StringBuilder()
        If Not String.IsNullOrEmpty(ServerUrl) Then
            ' Trailing slashes are trimmed because every segment below starts with "/", which
            ' would otherwise give "//".
            url.Append(ServerUrl.TrimEnd("/"c))
        ElseIf (String.IsNullOrEmpty(TenantId)) Then
            url.Append($"{Schema}://{Region}{ServiceSeparator}{Service}.{ServerDependant}")
        Else
            url.Append($"{Schema}://{TenantId}-{Region}{ServiceSeparator}{Service}.{ServerDependant}")
        End If
        If Not String.IsNullOrEmpty(RootPath) Then url.Append($"/{RootPath}")
        If Not String.IsNullOrEmpty(Corpus) Then url.Append($"/{Corpus}")
        ' The corpus is repeated here, so corpus "c" and type "t" give "/c/c:t", and an empty
        ' corpus gives "/:t".
        If Not String.IsNullOrEmpty(Type) Then url.Append($"/{Corpus}:{Type}")
        If Not String.IsNullOrEmpty(ObjectId) Then url.Append($"/{ObjectId}")
        If Not String.IsNullOrEmpty(Path) Then url.Append($"/{Path}")

        ' An empty collection adds no "?"; the collection's ToString writes the pairs URL-encoded.
        If _query.Count > 0 Then
            url.Append("?"c).Append(_query.ToString())
        End If
        Return url.ToString()
    End Function

    ''' <summary>
    ''' Callers add parameters through Query, which changes this collection in place.
    ''' </summary>
    Private ReadOnly _query As Specialized.NameValueCollection

    Public ReadOnly Property Query() As Specialized.NameValueCollection
        Get
            Return _query
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return BuildUrl()
    End Function

End Class
