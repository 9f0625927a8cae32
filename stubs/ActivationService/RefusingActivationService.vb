' Stands in for the licence activation web service (token, activate, release, file status and
' download under api/ and licenses/). It refuses every activation and release; it serves no
' licence file.
Imports System.Net
Imports System.Text
Imports System.Threading

Public Class RefusingActivationService
    Implements IDisposable

    Public Const RefusalCode As Integer = 3
    Public Const ActivationRefusal As String = "Activation refused by the stand-in activation service."
    Public Const ReleaseRefusal As String = "Release refused by the stand-in activation service."

    Private ReadOnly _listener As New HttpListener()
    Private _thread As Thread

    ''' <summary>
    ''' The prefix the service listens on, such as http://127.0.0.1:8099/.
    ''' </summary>
    Public ReadOnly Property Prefix As String

    ''' <summary>
    ''' The paths of the requests received, in order.
    ''' </summary>
    Public ReadOnly Property Requests As New List(Of String)

    Public Sub New(prefix As String)
        Me.Prefix = prefix
        _listener.Prefixes.Add(prefix)
    End Sub

    Public Sub Start()
        _listener.Start()
        _thread = New Thread(AddressOf Serve) With {.IsBackground = True}
        _thread.Start()
    End Sub

    Private Sub Serve()
        While _listener.IsListening
            Dim context As HttpListenerContext
            Try
                context = _listener.GetContext()
            Catch ex As HttpListenerException
                Return
            Catch ex As ObjectDisposedException
                Return
            End Try
            Dim path = context.Request.Url.AbsolutePath
            SyncLock Requests
                Requests.Add(path)
            End SyncLock
            If path.EndsWith("/api/token-auth/") Then
                Reply(context, 200, "application/json", "{""token"":""stand-in-session""}")
            ElseIf path.EndsWith("/api/licenses/activate/") Then
                Reply(context, 200, "application/json", String.Format("{{""activation_status"":{{""id"":{0},""pk"":{0},""message"":""{1}""}}}}", RefusalCode, ActivationRefusal))
            ElseIf path.EndsWith("/api/licenses/release/") Then
                Reply(context, 403, "text/plain", ReleaseRefusal)
            Else
                Reply(context, 404, "text/plain", "Not found.")
            End If
        End While
    End Sub

    Private Shared Sub Reply(context As HttpListenerContext, status As Integer, contentType As String, body As String)
        Dim data = Encoding.UTF8.GetBytes(body)
        context.Response.StatusCode = status
        context.Response.ContentType = contentType
        context.Response.ContentLength64 = data.Length
        context.Response.OutputStream.Write(data, 0, data.Length)
        context.Response.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _listener.IsListening Then _listener.Stop()
        _listener.Close()
    End Sub

End Class
