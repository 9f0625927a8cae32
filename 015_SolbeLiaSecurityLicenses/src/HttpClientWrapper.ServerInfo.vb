Imports System.IO
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Reflection
Imports System.Runtime.Serialization
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Library

''' <summary>
''' Requests bound to a ServerInfo: its BaseAddress and RequestTimeout are used, and derived
''' wrappers add their headers in SetRequestHeaders and sign in through LogIn.
''' </summary>
Partial Public Class HttpClientWrapper

    Private ReadOnly _serverInfo As ServerInfo
    Private ReadOnly _sessionCookies As String

    Public Sub New()
    End Sub

    Public Sub New(serverInfo As ServerInfo, sessionCookies As String)
        If serverInfo Is Nothing Then Throw New ArgumentNullException(NameOf(serverInfo))
        _serverInfo = serverInfo
        _sessionCookies = sessionCookies
        BaseAddress = serverInfo.BaseAddress
    End Sub

    Public ReadOnly Property ServerInfo As ServerInfo
        Get
            Return _serverInfo
        End Get
    End Property

    Public Overridable Function IsLoggedIn() As Boolean
        Return False
    End Function

    Public Overridable Function LogIn() As Boolean
        Return False
    End Function

    Public Overridable Sub LogOut()
    End Sub

    ''' <summary>
    ''' Sets the headers every request to the server carries. The session cookies go with the
    ''' wrapper's handler.
    ''' </summary>
    Protected Overridable Sub SetRequestHeaders(client As HttpClient)
        client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
    End Sub

    Private Function CreateClient() As HttpClient
        Dim client As New HttpClient(Handler, False)
        client.BaseAddress = ServiceAddress
        If _serverInfo IsNot Nothing AndAlso _serverInfo.RequestTimeout > TimeSpan.Zero Then
            client.Timeout = _serverInfo.RequestTimeout
        End If
        SetRequestHeaders(client)
        Return client
    End Function

    Private Function Send(Of T)(request As Func(Of HttpClient, Task(Of HttpResponseMessage))) As ResponseData(Of T)
        Log.TraceInformation("Get response of type '{0}'", GetType(T).FullName)
        Dim response As New ResponseData(Of T)
        Using client = CreateClient()
            Dim responseTask = request(client)
            responseTask.Wait()
            Dim readTask = responseTask.Result.Content.ReadAsStringAsync()
            readTask.Wait()
            Dim resultString = readTask.Result
            LogResponseHeaders(responseTask.Result.Headers)
            LogResultContent(resultString)
            response.StatusCode = responseTask.Result.StatusCode
            response.Headers = responseTask.Result.Headers
            response.Content = resultString
            If GetType(T) Is GetType(String) Then
                response.Data = CType(CObj(resultString), T)
            Else
                Try
                    response.Data = JSON.GetObject(Of T)(resultString)
                Catch sx As SerializationException
                    Log.TraceInformation("Could not deserialize content as JSON")
                    Log.TraceException(sx)
                End Try
            End If
        End Using
        Return response
    End Function

    Public Function GetJSON(Of T)(path As String) As ResponseData(Of T)
        Log.TraceMethod(MethodBase.GetCurrentMethod)
        Log.Indent()
        Try
            Log.TraceInformation(path)
            Return Send(Of T)(Function(client) client.GetAsync(path))
        Finally
            Log.Unindent()
        End Try
    End Function

    Public Function PostJSON(Of TRequest, TResult)(path As String, request As TRequest) As ResponseData(Of TResult)
        Log.TraceMethod(MethodBase.GetCurrentMethod)
        Log.Indent()
        Try
            Log.TraceInformation(path)
            Log.TraceObject(request)
            Dim content As New StringContent(JSON.GetString(request), Text.Encoding.UTF8, "application/json")
            Return Send(Of TResult)(Function(client) client.PostAsync(path, content))
        Finally
            Log.Unindent()
        End Try
    End Function

    Public Function UploadFile(Of T)(url As String, data As MemoryStream, fileName As String, mimeType As String) As ResponseData(Of T)
        Log.TraceMethod(MethodBase.GetCurrentMethod)
        Dim fileContent As New ByteArrayContent(data.ToArray())
        fileContent.Headers.ContentType = New MediaTypeHeaderValue(mimeType)
        Dim content As New MultipartFormDataContent()
        content.Add(fileContent, "file", fileName)
        Return Send(Of T)(Function(client) client.PostAsync(url, content))
    End Function

    Public Function UploadFile(Of T)(url As String, file As FileInfo, mimeType As String) As ResponseData(Of T)
        Using data As New MemoryStream(IO.File.ReadAllBytes(file.FullName))
            Return UploadFile(Of T)(url, data, file.Name, mimeType)
        End Using
    End Function

End Class
