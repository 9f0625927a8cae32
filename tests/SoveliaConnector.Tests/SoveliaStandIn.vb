' Stands in for the Sovelia PLM REST service (auric/api/rest/) that 064 SoveliaServicesWrapper calls: form login that
' answers with an X-Access-Token header and a session cookie, ping, logout, schema, languages, resources, business
' objects (prepare, new, search, replace, checkout) and file upload. An HTTP listener on 127.0.0.1 that keeps users,
' sessions, objects and uploaded files; a wrong password is refused, a request without a session is unauthorized, an
' object checked out by another user can be neither checked out nor replaced.
Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports System.Web
Imports Newtonsoft.Json.Linq

Public NotInheritable Class SoveliaStandIn
    Implements IDisposable

    Private Const Prefix As String = "auric/api/rest/"

    Public Class StoredObject
        Public Property Uid As String = Guid.NewGuid().ToString()
        Public Property Fields As New Dictionary(Of String, String())
        Public Property LockedBy As String
    End Class

    Public Class StoredFile
        Public Property Name As String
        Public Property ContentType As String
        Public Property Content As Byte()
    End Class

    Private ReadOnly _listener As New HttpListener()
    Private ReadOnly _thread As Thread
    Private ReadOnly _sessions As New ConcurrentDictionary(Of String, String)
    Private _nextDocId As Integer

    Public ReadOnly Property Address As String
    Public ReadOnly Property Users As New Dictionary(Of String, String)
    Public ReadOnly Property Objects As New List(Of StoredObject)
    ''' <summary>Uploaded files by the target the client named.</summary>
    Public ReadOnly Property Files As New Dictionary(Of String, StoredFile)
    Public Property Language As String = "English"
    Public Property SchemaCounter As Integer = 1
    Public Property LoginPosts As Integer
    Public Property SchemaRequests As Integer

    Public ReadOnly Property SessionCount As Integer
        Get
            Return _sessions.Values.Distinct().Count()
        End Get
    End Property

    Public Sub New()
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = DirectCast(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Address = $"http://127.0.0.1:{port}/"
        _listener.Prefixes.Add(Address)
        _listener.Start()
        _thread = New Thread(AddressOf Serve) With {.IsBackground = True}
        _thread.Start()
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
                SyncLock Objects
                    Answer(context.Request, context.Response)
                End SyncLock
            Catch ex As Exception
                context.Response.StatusCode = 500
            End Try
            context.Response.Close()
        End While
    End Sub

    Private Sub Answer(request As HttpListenerRequest, response As HttpListenerResponse)
        Dim path = request.Url.AbsolutePath.TrimStart("/"c)
        If Not path.StartsWith(Prefix) Then
            response.StatusCode = 404
            Return
        End If
        path = path.Substring(Prefix.Length)
        Dim body As Byte()
        Using buffer As New MemoryStream()
            request.InputStream.CopyTo(buffer)
            body = buffer.ToArray()
        End Using

        If path = "user/login" AndAlso request.HttpMethod = "POST" Then
            LoginPosts += 1
            Dim form = HttpUtility.ParseQueryString(Encoding.UTF8.GetString(body))
            Dim password As String = Nothing
            If Not Users.TryGetValue(form("username"), password) OrElse password <> form("password") Then
                Reply(response, 401, New JObject From {{"httpCode", 401}, {"serverErrorMessage", "Invalid username or password"}})
                Return
            End If
            Dim token = Guid.NewGuid().ToString("N")
            Dim cookie = Guid.NewGuid().ToString("N")
            _sessions(token) = form("username")
            _sessions(cookie) = form("username")
            response.AddHeader("X-Access-Token", token)
            response.AppendHeader("Set-Cookie", $"AURICSESSION={cookie}; Path=/")
            Reply(response, 200, Result(LoginDetails(form("username"))))
            Return
        End If

        Dim user = FindUser(request)
        If user Is Nothing Then
            Reply(response, 401, New JObject From {{"httpCode", 401}, {"serverErrorMessage", "Not logged in"}})
            Return
        End If

        Select Case path
            Case "user/ping"
                Reply(response, 200, Result(LoginDetails(user)))
            Case "user/logout"
                For Each key In _sessions.Where(Function(s) s.Value = user).Select(Function(s) s.Key).ToList()
                    Dim ended As String = Nothing
                    _sessions.TryRemove(key, ended)
                Next
                Reply(response, 200, New JObject From {{"httpCode", 200}})
            Case "search/schema"
                SchemaRequests += 1
                Reply(response, 200, Result(Schema()))
            Case "language/list"
                Reply(response, 200, Result(New JObject From {{"languages", New JArray(New JObject From {{"name", Language}})}}))
            Case "language/resource"
                Dim resources = New JArray(New JObject From {{"key", "Description"}, {"value", request.QueryString("langname") & " Description"}})
                Reply(response, 200, Result(New JObject From {{"resources", resources}}))
            Case "businessobject/prepare", "businessobject/new", "businessobject/search", "businessobject/replace", "businessobject/checkout"
                Dim requested = JObject.Parse(Encoding.UTF8.GetString(body))("objects")(0)
                AnswerObject(path.Substring("businessobject/".Length), ReadFields(requested), user, response)
            Case Else
                If path.StartsWith("file/upload/") AndAlso request.HttpMethod = "POST" Then
                    Dim file = ReadUpload(request.ContentType, body)
                    Files(path.Substring("file/upload/".Length)) = file
                    Dim md5Hex = BitConverter.ToString(MD5.Create().ComputeHash(file.Content)).Replace("-", "").ToLowerInvariant()
                    Dim fileJson = New JObject From {{"name", file.Name}, {"uid", Guid.NewGuid().ToString()}, {"size", file.Content.Length}, {"md5", md5Hex}, {"isPrimary", True}}
                    Reply(response, 200, Result(New JObject From {{"files", New JArray(fileJson)}}))
                Else
                    Reply(response, 404, New JObject From {{"httpCode", 404}})
                End If
        End Select
    End Sub

    Private Sub AnswerObject(action As String, fields As Dictionary(Of String, String()), user As String, response As HttpListenerResponse)
        Dim found As StoredObject = Nothing
        If fields.ContainsKey("DocID") Then
            found = Objects.FirstOrDefault(Function(o) o.Fields.ContainsKey("DocID") AndAlso o.Fields("DocID")(0) = fields("DocID")(0))
        End If
        Select Case action
            Case "prepare"
                _nextDocId += 1
                Dim prepared As New StoredObject With {.Fields = fields}
                prepared.Fields("DocID") = {$"CW{_nextDocId:000000}"}
                Reply(response, 200, EventResult(action, prepared))
            Case "new"
                If found IsNot Nothing OrElse Not fields.ContainsKey("DocID") Then
                    Reply(response, 409, New JObject From {{"httpCode", 409}, {"serverErrorMessage", "Object exists or has no DocID"}})
                    Return
                End If
                Dim created As New StoredObject With {.Fields = fields}
                Objects.Add(created)
                Reply(response, 200, EventResult(action, created))
            Case "search"
                Dim matches = Objects.Where(Function(o) fields.All(Function(f) o.Fields.ContainsKey(f.Key) AndAlso o.Fields(f.Key)(0) = f.Value(0)))
                Reply(response, 200, EventResult(action, matches.ToArray()))
            Case Else
                If found Is Nothing Then
                    Reply(response, 404, New JObject From {{"httpCode", 404}, {"serverErrorMessage", "Object not found"}})
                ElseIf found.LockedBy IsNot Nothing AndAlso found.LockedBy <> user Then
                    Reply(response, 409, New JObject From {{"httpCode", 409}, {"serverErrorMessage", "Checked out by " & found.LockedBy}})
                ElseIf action = "replace" AndAlso found.LockedBy Is Nothing Then
                    Reply(response, 409, New JObject From {{"httpCode", 409}, {"serverErrorMessage", "Object is not checked out"}})
                Else
                    If action = "checkout" Then found.LockedBy = user
                    If action = "replace" Then
                        For Each field In fields
                            found.Fields(field.Key) = field.Value
                        Next
                    End If
                    Reply(response, 200, EventResult(action, found))
                End If
        End Select
    End Sub

    Private Function FindUser(request As HttpListenerRequest) As String
        Dim user As String = Nothing
        Dim token = request.Headers("X-Access-Token")
        If token IsNot Nothing AndAlso _sessions.TryGetValue(token, user) Then Return user
        Dim cookie = request.Cookies("AURICSESSION")
        If cookie IsNot Nothing AndAlso _sessions.TryGetValue(cookie.Value, user) Then Return user
        Return Nothing
    End Function

    Private Function LoginDetails(user As String) As JObject
        Return New JObject From {
            {"licenseType", "Professional"}, {"schemaCounter", SchemaCounter}, {"databaseName", "standin"},
            {"user", New JObject From {{"login", user}}},
            {"preferences", New JArray(New JObject From {{"name", "Language"}, {"value", Language}})}}
    End Function

    Private Function Schema() As JObject
        Dim drawing = New JObject From {
            {"name", "Drawing"}, {"events", New JArray("New")},
            {"typeFields", New JArray(New JObject From {{"name", "DocID"}}, New JObject From {{"name", "Description"}})},
            {"dependancyValues", New JArray(New JObject From {{"name", "ClassName"}, {"values", New JArray("Drawing")}})}}
        Return New JObject From {
            {"counter", SchemaCounter},
            {"userSchema", New JArray(Users.Keys.Select(Function(u) New JObject From {{"login", u}}))},
            {"fieldSchema", New JArray({"DocID", "Description", "ClassName", "TypeTree"}.Select(Function(f) New JObject From {{"name", f}, {"type", "string"}}))},
            {"classSchema", New JArray(New JObject From {{"name", "Drawing"}, {"primary", True}, {"file", True}})},
            {"typeTreeSchema", New JObject From {{"typeSchema", New JObject From {{"name", "Root"}, {"subTypes", New JArray(drawing)}}}}}}
    End Function

    Private Function EventResult(action As String, ParamArray found As StoredObject()) As JObject
        Dim objects = found.Select(Function(o) New JObject From {
            {"uid", o.Uid},
            {"baskets", New JArray(New JObject From {{"fields", New JArray(o.Fields.Select(Function(f) New JObject From {{"name", f.Key}, {"value", New JArray(f.Value)}}))}})},
            {"files", New JArray(Files.Where(Function(f) f.Key = o.Uid).Select(Function(f) New JObject From {{"name", f.Value.Name}, {"size", f.Value.Content.Length}}))}})
        Return Result(New JObject From {{"event", action}, {"eventMessage", ""}, {"objects", New JArray(objects)}})
    End Function

    Private Shared Function ReadFields(requested As JToken) As Dictionary(Of String, String())
        Return requested("baskets").SelectMany(Function(b) b("fields")).
            ToDictionary(Function(f) CStr(f("name")), Function(f) f("value").Select(Function(v) CStr(v)).ToArray())
    End Function

    ''' <summary>
    ''' The "file" part of a multipart/form-data body.
    ''' </summary>
    Private Shared Function ReadUpload(contentType As String, body As Byte()) As StoredFile
        Dim latin1 = Encoding.GetEncoding(28591)
        Dim boundary = "--" & contentType.Split({"boundary="}, StringSplitOptions.None)(1).Trim(""""c)
        Dim part = latin1.GetString(body).Split({boundary}, StringSplitOptions.None).First(Function(p) p.Contains("name=file") OrElse p.Contains("name=""file"""))
        Dim headerEnd = part.IndexOf(vbCrLf & vbCrLf)
        Dim headers = part.Substring(0, headerEnd)
        Dim name = headers.Split({"filename="}, StringSplitOptions.None)(1).Split({";"c, ControlChars.Cr})(0).Trim(""""c)
        Dim type = headers.Split({"Content-Type: "}, StringSplitOptions.None)(1).Split(ControlChars.Cr)(0)
        Dim content = part.Substring(headerEnd + 4, part.Length - headerEnd - 6)
        Return New StoredFile With {.Name = name, .ContentType = type, .Content = latin1.GetBytes(content)}
    End Function

    Private Shared Function Result(dto As JObject) As JObject
        Return New JObject From {{"httpCode", 200}, {"result", New JObject From {{"dto", dto}}}}
    End Function

    Private Shared Sub Reply(response As HttpListenerResponse, status As Integer, value As JObject)
        Dim bytes = Encoding.UTF8.GetBytes(value.ToString())
        response.StatusCode = status
        response.ContentType = "application/json"
        response.OutputStream.Write(bytes, 0, bytes.Length)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _listener.Close()
    End Sub

End Class
