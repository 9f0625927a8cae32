' Stands in for the web service an HTTP connection of a profile reads its JSON lists from: an HTTP listener on
' 127.0.0.1 that gives a token for the right user name and password (POST api/token-auth/, answer {"token": ...}),
' refuses others with 401 and no body, and answers a list's path with its JSON array when the request carries that token ("JWT token").
Imports System.Net
Imports System.Net.Sockets
Imports Newtonsoft.Json.Linq

Friend NotInheritable Class WebServiceStandIn
    Implements IDisposable

    Private Const Token As String = "7d3f0c1a"
    Private ReadOnly _listener As New HttpListener()
    Private ReadOnly _userName As String
    Private ReadOnly _password As String

    Public ReadOnly Property Address As String
    Public ReadOnly Property Lists As New Dictionary(Of String, String)

    Public Sub New(userName As String, password As String)
        _userName = userName
        _password = password
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Address = $"http://127.0.0.1:{port}/"
        _listener.Prefixes.Add(Address)
        _listener.Start()
        _listener.BeginGetContext(AddressOf Answer, Nothing)
    End Sub

    Private Sub Answer(result As IAsyncResult)
        Dim context As HttpListenerContext
        Try
            context = _listener.EndGetContext(result)
            _listener.BeginGetContext(AddressOf Answer, Nothing)
        Catch ex As Exception When TypeOf ex Is HttpListenerException OrElse TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is InvalidOperationException
            Return
        End Try
        Dim request = context.Request
        Dim status = 200
        Dim body = String.Empty
        Dim path = request.Url.AbsolutePath.TrimStart("/"c)
        If request.HttpMethod = "POST" AndAlso path = "api/token-auth/" Then
            Dim credentials = JObject.Parse(New IO.StreamReader(request.InputStream).ReadToEnd())
            If CStr(credentials("username")) = _userName AndAlso CStr(credentials("password")) = _password Then
                body = New JObject(New JProperty("token", Token)).ToString()
            Else
                status = 401
            End If
        ElseIf request.Headers("Authorization") <> "JWT " & Token Then
            status = 401
        ElseIf Lists.ContainsKey(path) Then
            body = Lists(path)
        Else
            status = 404
        End If
        Dim bytes = Text.Encoding.UTF8.GetBytes(body)
        context.Response.StatusCode = status
        context.Response.ContentType = "application/json"
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _listener.Close()
    End Sub

End Class
