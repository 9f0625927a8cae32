' Wraps the Sovelia REST calls on top of HttpClientWrapper and adds the JSON accept header, the
' user agent and, once known, the access token to requests. LogIn posts form-encoded credentials
' and keeps both the X-Access-Token header and the login response. Ping checks an existing session
' and also records the login response. The upload, ping, read and object calls pass each parsed
' reply to a handler built from the overridable HandleResponse hook and an optional caller
' validator. Schema, language and resource reads return Nothing on a non-200 status, while the
' object calls return the body whatever the status.
Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports SolbeLia.Library.Application
Imports SolbeLia.Library.Common

Public Class SoveliaServicesWrapper
    Inherits HttpClientWrapper

#Region "Private Variables"
    Private _traceSource As TraceSource
    ''' <summary>
    ''' Runs HandleResponse and then, when one was given, the caller's validator. Each call routes
    ''' its reply through this before looking at the status.
    ''' </summary>
    Private _handleResponse As Action(Of ResponseBase)
    ''' <summary>
    ''' Starts as the token handed in by the caller and is replaced by the header value after a
    ''' successful LogIn.
    ''' </summary>
    Private _authToken As String
    ''' <summary>
    ''' Set by a successful Ping and by every LogIn attempt, whether it succeeds or not.
    ''' </summary>
    Private _loginResponse As LoginResponse
    Private _deviceType As String
#End Region

#Region "Public Properties"
    Public Overloads ReadOnly Property ServerInfo As SoveliaServerInfo
        Get
            Return DirectCast(MyBase.ServerInfo, SoveliaServerInfo)
        End Get
    End Property

    Public ReadOnly Property AuthToken As String
        Get
            Return _authToken
        End Get
    End Property

    Public ReadOnly Property LoginResponse As LoginResponse
        Get
            Return _loginResponse
        End Get
    End Property

    Public ReadOnly Property DeviceType As String
        Get
            Return _deviceType
        End Get
    End Property

#End Region

#Region "Constructors"
    Public Sub New(serverInfo As SoveliaServerInfo, Optional authToken As String = Nothing, Optional sessionCookies As String = Nothing, Optional validateResponse As Action(Of ResponseBase) = Nothing, Optional deviceType As String = Nothing)
        MyBase.New(serverInfo, sessionCookies)
        _authToken = authToken
        _traceSource = New TraceSource("SoveliaServicesWrapper", SourceLevels.All)
        If validateResponse Is Nothing Then
            ' The hook always runs first. A validator, when given, runs after it on the same
            ' reply.
            _handleResponse = Sub(r) HandleResponse(r)
        Else
            _handleResponse = Sub(r)
                                  HandleResponse(r)
                                  validateResponse(r)
                              End Sub
        End If

        _deviceType = deviceType

        ' This is a process-wide ServicePointManager setting, so creating a wrapper forces TLS 1.2
        ' for later connections in the whole process, not only for this wrapper.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

    End Sub
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Empty by default. A subclass override sees every routed reply, including failed ones,
    ''' because it is called before any status check.
    ''' </summary>
    Protected Overridable Sub HandleResponse(callback As ResponseBase)
    End Sub

    ''' <summary>
    ''' Base headers are set first. The token header is added only when a token is known, so
    ''' requests go out without it until one is set.
    ''' </summary>
    Protected Overrides Sub SetRequestHeaders(client As HttpClient)
        MyBase.SetRequestHeaders(client)
        If Not String.IsNullOrEmpty(_authToken) Then
            client.DefaultRequestHeaders.Add("X-Access-Token", _authToken)
        End If

        ' Other unique request headers go here.
        client.DefaultRequestHeaders.UserAgent.Add(New ProductInfoHeaderValue("SoveliaConnector", "1.0"))
        client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
        client.DefaultRequestHeaders.Connection.Add("keep-alive")

    End Sub

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' The stream is cast to MemoryStream, so callers must pass one. The MIME type is looked up
    ''' from the file name through MimeTypeMap.
    ''' </summary>
    Public Overloads Function UploadFile(ByVal [to] As String, ByVal data As Stream, ByVal fileName As String) As UploadFileResponse
        If String.IsNullOrEmpty([to]) Then
            Throw New ArgumentNullException(NameOf([to]), "File destination is not specified.")
        End If

        _traceSource.TraceInformation("Uploading file {0} from stream", fileName)
        Dim url = ServerInfo.UploadFilePath([to])
        Dim mimeType = MimeTypeMap.GetMimeType(fileName)

        Dim responseData = MyBase.UploadFile(Of UploadFileResponse)(url, CType(data, MemoryStream), fileName, mimeType)
        _handleResponse(responseData.Data)

        ' The handler has already seen the reply. A non-200 status reaches the caller only as
        ' Nothing.
        If responseData.StatusCode = HttpStatusCode.OK Then
            Return responseData.Data
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' The destination is checked before the file, so an empty destination throws
    ''' ArgumentNullException even when the file is missing. A missing file throws
    ''' FileNotFoundException before any request is sent.
    ''' </summary>
    Public Overloads Function UploadFile(ByVal [to] As String, ByVal filePath As String) As UploadFileResponse

        If String.IsNullOrEmpty([to]) Then
            Throw New ArgumentNullException(NameOf([to]), "File destination is not specified.")
        End If

        Dim fi = New FileInfo(filePath)
        If Not fi.Exists Then
            Throw New FileNotFoundException("File to be uploaded not found.", filePath)
        End If

        _traceSource.TraceInformation("Uploading file {0}", filePath)
        Dim url = ServerInfo.UploadFilePath([to])
        Dim mimeType = MimeTypeMap.GetMimeType(fi.Name)

        Dim responseData = MyBase.UploadFile(Of UploadFileResponse)(url, fi, mimeType)
        _handleResponse(responseData.Data)

        If responseData.StatusCode = HttpStatusCode.OK Then
            Return responseData.Data
        Else
            Return Nothing
        End If
    End Function

    Public Function Ping() As Boolean
        _traceSource.TraceEvent(TraceEventType.Verbose, 0, "Pinging server")

        Dim responseData = RawPing()
        _handleResponse(responseData.Data)

        ' On failure, _loginResponse keeps whatever an earlier call stored.
        If responseData.StatusCode = HttpStatusCode.OK Then
            _loginResponse = responseData.Data
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Unlike Ping, this leaves both the handler and _loginResponse untouched, so callers get the
    ''' raw status and body to judge themselves.
    ''' </summary>
    Public Function RawPing() As ResponseData(Of LoginResponse)
        _traceSource.TraceEvent(TraceEventType.Verbose, 1, "Sending raw ping to server")
        Return GetJSON(Of LoginResponse)(ServerInfo.PingPath)
    End Function

    ''' <summary>
    ''' The logout reply is neither checked nor passed to the handler, and the stored token is left
    ''' in place.
    ''' </summary>
    Public Overrides Sub LogOut()
        _traceSource.TraceInformation("Logging out")
        Dim request As New LogoutRequest()
        PutJSON(Of LogoutRequest, LogoutResponse)(ServerInfo.UserLogoutPath, request)
    End Sub

    Public Function GetSchema() As SoveliaSchema
        _traceSource.TraceInformation("Fetching schema from server")

        Dim response = GetJSON(Of GenericResponse(Of ParsedSoveliaSchema))(ServerInfo.SchemaPath)
        _handleResponse(response.Data)

        If response.StatusCode = HttpStatusCode.OK Then
            ' Keeps both the raw response text and the parsed result, unwrapped from the two
            ' Result levels of the generic envelope.
            Return New SoveliaSchema(response.Content, response.Data.Result.Result)
        Else
            Return Nothing
        End If
    End Function

    Public Function GetLanguages() As GetLanguagesResult
        _traceSource.TraceInformation("Fetching languages from server")

        Dim response = GetJSON(Of GenericResponse(Of GetLanguagesResult))(ServerInfo.LanguagesPath)
        _handleResponse(response.Data)

        If response.StatusCode = HttpStatusCode.OK Then
            Return response.Data.Result.Result
        Else
            Return Nothing
        End If
    End Function

    Public Function GetResources(language As String) As SoveliaResources
        _traceSource.TraceInformation("Fetching resources for language {0} from server", language)

        Dim response = GetJSON(Of GenericResponse(Of ParsedResources))(ServerInfo(language))
        _handleResponse(response.Data)

        If response.StatusCode = HttpStatusCode.OK Then
            Return New SoveliaResources() With {.ParsedResources = response.Data.Result.Result, .RawResources = response.Content}
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Credentials leave their SecureStrings only as BSTRs, which the Finally block frees. The
    ''' plain strings are escaped and joined with &amp;; for example, user "a b" becomes
    ''' username=a%20b.
    ''' </summary>
    Public Overrides Function LogIn() As Boolean
        _traceSource.TraceInformation("Logging in to Sovelia")

        Dim user As IntPtr = IntPtr.Zero
        Dim pass As IntPtr = IntPtr.Zero

        Log.TraceMethod(MethodBase.GetCurrentMethod())
        Log.Indent("LogIn")

        Try
            Log.TraceInformation($"Using base address: {ServerInfo.BaseAddress.AbsoluteUri}")

            ' First Encode the data to send.
            user = Marshal.SecureStringToBSTR(ServerInfo.Username)
            pass = Marshal.SecureStringToBSTR(ServerInfo.Password)
            Dim data As New List(Of String) From {
                $"username={Uri.EscapeDataString(Marshal.PtrToStringBSTR(user))}",
                $"password={Uri.EscapeDataString(Marshal.PtrToStringBSTR(pass))}",
                $"devicetype={Uri.EscapeDataString(_deviceType)}",
                $"apptype={Uri.EscapeDataString("Sovelia Connector")}",
                $"license={Uri.EscapeDataString("Professional")}",
                $"longsession={Uri.EscapeDataString("true")}",
                $"own={Uri.EscapeDataString("true")}"
            }

            Dim encodedData As String = String.Join("&", data)
            Const contentType As String = "application/x-www-form-urlencoded"

            Dim response = PostRawData(Of LoginResponse)(ServerInfo.TokenPath, encodedData, contentType)
            ' Stored before the check, so a failed attempt still replaces the previous login
            ' response.
            _loginResponse = response.Data
            ' Success is judged on the HttpCode field of the parsed body, not on the transport
            ' status. The new token is the first X-Access-Token header value.
            If response.Data.HttpCode = HttpStatusCode.OK Then
                _authToken = response.Headers.GetValues("X-Access-Token").FirstOrDefault()
                _traceSource.TraceInformation("Successfully logged into Sovelia")
                Return True
            Else
                _traceSource.TraceEvent(TraceEventType.Error, 3, "Failed to log into Sovelia, server returned {0} {1}", response.Data.HttpCode, response.Data.ServerErrorMessage)
                Return False
            End If
        Finally
            ' Frees the unmanaged copies of the username and password on every exit path,
            ' including a thrown post.
            Marshal.FreeBSTR(user)
            Marshal.FreeBSTR(pass)
            ' Pairs with the Indent above so the log nesting stays balanced whether the post
            ' succeeds or throws.
            Log.Unindent("LogIn")
        End Try

    End Function

    ''' <summary>
    ''' Posts to the prepare path and returns the body after the handler runs, even for a non-200
    ''' reply, so callers must check the envelope themselves.
    ''' </summary>
    Public Function PrepareObject(request As SoveliaObjectRequest) As GenericResponse(Of EventResponse)
        _traceSource.TraceEvent(TraceEventType.Information, 0, "Preparing object")

        Dim responseData = PostJSON(Of SoveliaObjectRequest, GenericResponse(Of EventResponse))(ServerInfo.PreparePath, request)

        ' Handle the response.
        _handleResponse(responseData.Data)

        ' Return response content.
        Return responseData.Data
    End Function

    ''' <summary>
    ''' Same pattern as PrepareObject, but posts to the create-new path.
    ''' </summary>
    Public Function CreateObject(request As SoveliaObjectRequest) As GenericResponse(Of EventResponse)
        _traceSource.TraceEvent(TraceEventType.Information, 0, "Creating object")

        Dim responseData = PostJSON(Of SoveliaObjectRequest, GenericResponse(Of EventResponse))(ServerInfo.CreateNewPath, request)

        ' Handle the response.
        _handleResponse(responseData.Data)

        ' Return response content.
        Return responseData.Data
    End Function

    Public Function GetObject(request As SoveliaObjectRequest) As GenericResponse(Of EventResponse)
        _traceSource.TraceEvent(TraceEventType.Information, 0, "Getting object")

        Dim responseData = PostJSON(Of SoveliaObjectRequest, GenericResponse(Of EventResponse))(ServerInfo.GetObjectPath, request)

        ' Handle the response.
        _handleResponse(responseData.Data)

        ' Return response content.
        Return responseData.Data
    End Function

    ''' <summary>
    ''' Same pattern as PrepareObject, but posts to the update path; a rejected update shows only in
    ''' the returned envelope or through the handler.
    ''' </summary>
    Public Function UpdateObject(request As SoveliaObjectRequest) As GenericResponse(Of EventResponse)
        _traceSource.TraceEvent(TraceEventType.Information, 0, "Updating object")

        Dim responseData = PostJSON(Of SoveliaObjectRequest, GenericResponse(Of EventResponse))(ServerInfo.UpdateObjectPath, request)

        ' Handle the response.
        _handleResponse(responseData.Data)

        ' Return response content.
        Return responseData.Data
    End Function

    ''' <summary>
    ''' Same pattern as PrepareObject, but posts to the check-out path; a failed check-out is
    ''' visible only in the returned envelope.
    ''' </summary>
    Public Function CheckOutObject(request As SoveliaObjectRequest) As GenericResponse(Of EventResponse)
        _traceSource.TraceEvent(TraceEventType.Information, 0, "Checking out object")

        Dim responseData = PostJSON(Of SoveliaObjectRequest, GenericResponse(Of EventResponse))(ServerInfo.CheckOutObjectPath, request)

        ' Handle the response.
        _handleResponse(responseData.Data)

        ' Return response content.
        Return responseData.Data
    End Function

#End Region

End Class
