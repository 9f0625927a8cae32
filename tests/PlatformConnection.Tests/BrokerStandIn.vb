' Stands in for the platform's event broker that 063 EventListener reaches through Stomp.Net: a STOMP 1.2 listener on
' 127.0.0.1 that takes one agent connection (login and passcode checked), records its subscriptions and
' acknowledgements, and sends the events it is given to the subscribers of their topic.
Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public NotInheritable Class BrokerStandIn
    Implements IDisposable

    Private ReadOnly _listener As New TcpListener(IPAddress.Loopback, 0)
    Private ReadOnly _subscriptions As New Dictionary(Of String, String)
    Private ReadOnly _subscribed As New ManualResetEventSlim()
    Private _stream As NetworkStream
    Private _next As Integer

    Public ReadOnly Property Uri As String
    Public ReadOnly Property Agents As New Dictionary(Of String, String)
    Public ReadOnly Property Acknowledged As New ConcurrentBag(Of String)

    Public Sub New()
        _listener.Start()
        Uri = $"tcp://127.0.0.1:{DirectCast(_listener.LocalEndpoint, IPEndPoint).Port}"
        Dim thread = New Thread(AddressOf Serve) With {.IsBackground = True}
        thread.Start()
    End Sub

    ''' <summary>
    ''' Sends a JSON event to the subscribers of a topic once one has subscribed; False if none does within the timeout.
    ''' </summary>
    Public Function Publish(topic As String, json As String, timeout As TimeSpan) As Boolean
        If Not _subscribed.Wait(timeout) Then Return False
        Dim body = Encoding.UTF8.GetBytes(json)
        For Each subscription In _subscriptions.Where(Function(s) s.Value = "/topic/" & topic).ToList()
            Dim id = "msg-" & Interlocked.Increment(_next)
            Send($"MESSAGE{vbLf}subscription:{subscription.Key}{vbLf}message-id:{id}{vbLf}ack:{id}{vbLf}destination:{subscription.Value}{vbLf}content-length:{body.Length}{vbLf}{vbLf}", body)
        Next
        Return True
    End Function

    Private Sub Serve()
        Try
            Dim client = _listener.AcceptTcpClient()
            _stream = client.GetStream()
            Do
                Dim frame = ReadFrame()
                If frame Is Nothing Then Exit Do
                Dim lines = frame.Split(CChar(vbLf))
                Dim headers = lines.Skip(1).TakeWhile(Function(l) l.Length > 0).
                    ToDictionary(Function(l) l.Substring(0, l.IndexOf(":"c)), Function(l) l.Substring(l.IndexOf(":"c) + 1))
                Select Case lines(0)
                    Case "CONNECT", "STOMP"
                        Dim password As String = Nothing
                        If Agents.TryGetValue(headers("login"), password) AndAlso password = headers("passcode") Then
                            Send($"CONNECTED{vbLf}version:1.2{vbLf}{vbLf}", New Byte() {})
                        Else
                            Send($"ERROR{vbLf}message:Bad credentials{vbLf}{vbLf}", New Byte() {})
                            Exit Do
                        End If
                    Case "SUBSCRIBE"
                        _subscriptions(headers("id")) = headers("destination")
                        _subscribed.Set()
                    Case "ACK"
                        Acknowledged.Add(headers("id"))
                    Case "DISCONNECT"
                        Exit Do
                End Select
            Loop
            client.Close()
        Catch ex As Exception
        End Try
    End Sub

    Private Function ReadFrame() As String
        Dim bytes = New MemoryStream()
        Dim b = _stream.ReadByte()
        While b = 10
            b = _stream.ReadByte()
        End While
        While b > 0
            bytes.WriteByte(CByte(b))
            b = _stream.ReadByte()
        End While
        If b < 0 Then Return Nothing
        Return Encoding.UTF8.GetString(bytes.ToArray())
    End Function

    Private Sub Send(head As String, body As Byte())
        Dim bytes = Encoding.UTF8.GetBytes(head).Concat(body).Concat(New Byte() {0}).ToArray()
        SyncLock _listener
            _stream.Write(bytes, 0, bytes.Length)
        End SyncLock
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _listener.Stop()
        If _stream IsNot Nothing Then _stream.Dispose()
    End Sub

End Class
