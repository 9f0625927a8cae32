' Stands in for the platform's web services that 063 PlatformApi calls: the passport (login ticket, form login with a
' redirect to the service, logout), the space application (CSRF token), RelNav getEcosystem, the modeler's documents
' (document, download ticket) and the file server that answers a ticket. An HTTP listener on 127.0.0.1 that keeps
' users, agents, sessions, relations and files; a wrong password or another collaborative space is refused.
Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports System.Web
Imports Newtonsoft.Json.Linq

Public NotInheritable Class PlatformStandIn
    Implements IDisposable

    Public Class StoredFile
        Public Property Id As String
        Public Property FileName As String
        Public Property Content As Byte()
        ''' <summary>Checksum the document reports; by default the MD5 of Content.</summary>
        Public Property Checksum As String
    End Class

    Private Class Session
        Public User As String
        Public Csrf As String
    End Class

    Private ReadOnly _listener As New HttpListener()
    Private ReadOnly _thread As Thread
    Private ReadOnly _sessions As New ConcurrentDictionary(Of String, Session)
    Private ReadOnly _serviceTickets As New ConcurrentDictionary(Of String, String)
    Private ReadOnly _downloadTickets As New ConcurrentDictionary(Of String, StoredFile)
    Private _loginTicket As String
    Private _next As Integer

    Public ReadOnly Property Address As String
    Public ReadOnly Property Users As New Dictionary(Of String, String)
    Public ReadOnly Property Agents As New Dictionary(Of String, String)
    ''' <summary>Security contexts (role.company.collaborative space) the users and agents may work in.</summary>
    Public ReadOnly Property SecurityContexts As New HashSet(Of String)
    ''' <summary>Relations: (item id, relation name) to the ids at its other end.</summary>
    Public ReadOnly Property Relations As New Dictionary(Of Tuple(Of String, String), String())
    Public ReadOnly Property Documents As New Dictionary(Of String, StoredFile)

    Public ReadOnly Property SessionCount As Integer
        Get
            Return _sessions.Count
        End Get
    End Property

    Public Sub New()
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = DirectCast(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Address = $"http://127.0.0.1:{port}"
        _listener.Prefixes.Add(Address & "/")
        _listener.Start()
        _thread = New Thread(AddressOf Serve) With {.IsBackground = True}
        _thread.Start()
    End Sub

    Public Sub Relate(fromId As String, relation As String, ParamArray toIds As String())
        Relations(Tuple.Create(fromId, relation)) = toIds
    End Sub

    Private Sub Serve()
        While _listener.IsListening
            Dim context As HttpListenerContext
            Try
                context = _listener.GetContext()
            Catch ex As Exception
                Exit While
            End Try
            Try
                Answer(context.Request, context.Response)
            Catch ex As Exception
                context.Response.StatusCode = 500
            End Try
            context.Response.Close()
        End While
    End Sub

    Private Sub Answer(request As HttpListenerRequest, response As HttpListenerResponse)
        Dim path = request.Url.AbsolutePath.TrimStart("/"c)
        Dim body As String
        Using reader As New StreamReader(request.InputStream, Encoding.UTF8)
            body = reader.ReadToEnd()
        End Using

        ' Passport
        If path = "login" AndAlso request.QueryString("action") = "get_auth_params" Then
            _loginTicket = "LT-" & Interlocked.Increment(_next)
            Json(response, New JObject From {{"response", "login"}, {"lt", _loginTicket}})
        ElseIf path = "login" AndAlso request.HttpMethod = "POST" Then
            Dim form = HttpUtility.ParseQueryString(body)
            Dim password As String = Nothing
            If form("lt") = _loginTicket AndAlso Users.TryGetValue(form("username"), password) AndAlso password = form("password") Then
                _loginTicket = Nothing
                Dim ticket = "ST-" & Interlocked.Increment(_next)
                _serviceTickets(ticket) = form("username")
                Redirect(response, request.QueryString("service") & "&ticket=" & ticket)
            Else
                Html(response, "<html><body>Invalid credentials</body></html>")
            End If
        ElseIf path = "logout" Then
            Dim cookie = request.Cookies("JSESSIONID")
            Dim ended As Session = Nothing
            If cookie IsNot Nothing Then _sessions.TryRemove(cookie.Value, ended)
            Redirect(response, "/3DPassport/login")
        ElseIf path = "enovia/" AndAlso request.QueryString("ticket") IsNot Nothing Then
            Dim user As String = Nothing
            If Not _serviceTickets.TryRemove(request.QueryString("ticket"), user) Then
                response.StatusCode = 401
                Return
            End If
            Dim id = Guid.NewGuid().ToString("N")
            _sessions(id) = New Session With {.User = user}
            response.AppendHeader("Set-Cookie", $"JSESSIONID={id}; Path=/")
            Html(response, "<html><body>3DSpace</body></html>")
        ElseIf path.StartsWith("fcs/") Then
            Dim file As StoredFile = Nothing
            If Not _downloadTickets.TryRemove(path.Substring(4), file) Then
                response.StatusCode = 404
                Return
            End If
            response.ContentType = "application/octet-stream"
            response.OutputStream.Write(file.Content, 0, file.Content.Length)
        ElseIf path.StartsWith("enovia/resources/") Then
            Dim session = FindSession(request)
            If session Is Nothing OrElse Not SecurityContexts.Contains(request.Headers("SecurityContext")) Then
                response.StatusCode = 401
                Return
            End If
            AnswerSpace(path.Substring("enovia/resources/".Length), request, body, session, response)
        Else
            response.StatusCode = 404
        End If
    End Sub

    Private Sub AnswerSpace(path As String, request As HttpListenerRequest, body As String, session As Session, response As HttpListenerResponse)
        Dim modeler = "v1/modeler/documents/"
        If path = "v1/application/CSRF" Then
            session.Csrf = Guid.NewGuid().ToString("N")
            Json(response, New JObject From {{"success", True}, {"csrf", CsrfJson(session)}})
        ElseIf path = "enorelnav/v2/navigate/getEcosystem" AndAlso request.HttpMethod = "POST" Then
            Dim payload = JObject.Parse(body)
            Dim key = Tuple.Create(CStr(payload("items")(0)("id")), CStr(payload("relations")(0)))
            Dim ids As String() = Nothing
            If Not Relations.TryGetValue(key, ids) Then ids = New String() {}
            Json(response, New JObject From {{"objects", New JArray(ids.Select(Function(i) New JObject From {{"id", i}}))}})
        ElseIf path.StartsWith(modeler) AndAlso request.HttpMethod = "GET" Then
            Dim file As StoredFile = Nothing
            If Not Documents.TryGetValue(path.Substring(modeler.Length), file) Then
                Json(response, New JObject From {{"success", True}, {"data", New JArray()}})
                Return
            End If
            If session.Csrf Is Nothing Then session.Csrf = Guid.NewGuid().ToString("N")
            Dim checksum = If(file.Checksum, BitConverter.ToString(MD5.Create().ComputeHash(file.Content)).Replace("-", ""))
            Dim fileJson = New JObject From {{"id", file.Id}, {"dataelements", New JObject From {
                {"title", file.FileName}, {"fileSize", file.Content.Length.ToString()}, {"fileChecksum", "MD5::" & checksum.ToLowerInvariant()}}}}
            Dim document = New JObject From {{"id", path.Substring(modeler.Length)}, {"type", "Document"},
                {"relatedData", New JObject From {{"files", New JArray(fileJson)}}}}
            Json(response, New JObject From {{"success", True}, {"data", New JArray(document)}, {"csrf", CsrfJson(session)}})
        ElseIf path.StartsWith(modeler) AndAlso path.EndsWith("/DownloadTicket") AndAlso request.HttpMethod = "PUT" Then
            If session.Csrf Is Nothing OrElse request.Headers("ENO_CSRF_TOKEN") <> session.Csrf Then
                response.StatusCode = 403
                Json(response, New JObject From {{"success", False}, {"error", "Invalid CSRF token"}})
                Return
            End If
            Dim parts = path.Substring(modeler.Length).Split("/"c)
            Dim file As StoredFile = Nothing
            If Not Documents.TryGetValue(parts(0), file) OrElse file.Id <> parts(2) Then
                Json(response, New JObject From {{"success", False}, {"data", New JArray()}})
                Return
            End If
            Dim ticket = Guid.NewGuid().ToString("N")
            _downloadTickets(ticket) = file
            Json(response, New JObject From {{"success", True}, {"data", New JArray(New JObject From {{"id", file.Id},
                {"dataelements", New JObject From {{"ticketURL", $"{Address}/fcs/{ticket}"}, {"fileName", file.FileName}}}})}})
        Else
            response.StatusCode = 404
        End If
    End Sub

    ''' <summary>
    ''' The session of the service login's cookie, or of an agent's Basic credentials.
    ''' </summary>
    Private Function FindSession(request As HttpListenerRequest) As Session
        Dim cookie = request.Cookies("JSESSIONID")
        Dim session As Session = Nothing
        If cookie IsNot Nothing AndAlso _sessions.TryGetValue(cookie.Value, session) Then Return session
        Dim authorization = request.Headers("Authorization")
        If authorization Is Nothing OrElse Not authorization.StartsWith("Basic ") Then Return Nothing
        Dim pair = Encoding.UTF8.GetString(Convert.FromBase64String(authorization.Substring(6))).Split({":"c}, 2)
        Dim password As String = Nothing
        If pair.Length <> 2 OrElse Not Agents.TryGetValue(pair(0), password) OrElse password <> pair(1) Then Return Nothing
        Return _sessions.GetOrAdd("agent:" & pair(0), Function(k) New Session With {.User = pair(0)})
    End Function

    Private Shared Function CsrfJson(session As Session) As JObject
        Return New JObject From {{"name", "ENO_CSRF_TOKEN"}, {"value", session.Csrf}}
    End Function

    Private Shared Sub Redirect(response As HttpListenerResponse, location As String)
        response.StatusCode = 302
        response.AddHeader("Location", location)
    End Sub

    Private Shared Sub Json(response As HttpListenerResponse, value As JObject)
        Write(response, "application/json", value.ToString())
    End Sub

    Private Shared Sub Html(response As HttpListenerResponse, value As String)
        Write(response, "text/html", value)
    End Sub

    Private Shared Sub Write(response As HttpListenerResponse, contentType As String, text As String)
        Dim bytes = Encoding.UTF8.GetBytes(text)
        response.ContentType = contentType
        response.OutputStream.Write(bytes, 0, bytes.Length)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _listener.Close()
    End Sub

End Class
