' Stands in for the Stomp.Net client library (namespaces Stomp.Net and Stomp.Net.Stomp), which NuGet does not serve here:
' the members 063 MessageBusConnection calls, over a plain STOMP 1.2 exchange on TCP (tcp://host:port) or TLS (ssl://host:port).
Imports System.IO
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Namespace Stomp.Net

    Public Enum AcknowledgementMode
        AutoAcknowledge
        ClientAcknowledge
        IndividualAcknowledge
    End Enum

    Public Class StompConnectionSettings
        Public Property UserName As String
        Public Property Password As String
        Public Property AcknowledgementMode As AcknowledgementMode = AcknowledgementMode.AutoAcknowledge
    End Class

    ''' <summary>
    ''' Raised for transport failures: a lost socket or a broker that ends the exchange.
    ''' </summary>
    Public Class IoException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub
    End Class

    Public Interface IDestination
        ReadOnly Property Name As String
    End Interface

    Public Interface ITopic
        Inherits IDestination
    End Interface

    Public Interface IBytesMessage
        ReadOnly Property Content As Byte()
        Sub Acknowledge()
    End Interface

    Public Interface IMessageConsumer
        Inherits IDisposable
        Event Listener(ByVal message As IBytesMessage)
        Sub Close()
    End Interface

    Public Interface ISession
        Function GetTopic(ByVal name As String) As ITopic
        Function CreateConsumer(ByVal destination As IDestination) As IMessageConsumer
    End Interface

    Public Interface IConnection
        Inherits IDisposable
        Event ExceptionListener(ByVal exception As Exception)
        Function CreateSession() As ISession
        Sub Start()
        Sub Close()
    End Interface

    Public Class ConnectionFactory

        Private ReadOnly _brokerUri As Uri
        Private ReadOnly _settings As StompConnectionSettings

        Public Sub New(ByVal brokerUri As String, ByVal settings As StompConnectionSettings)
            _brokerUri = New Uri(brokerUri)
            _settings = settings
        End Sub

        Public Function CreateConnection() As IConnection
            Return New Stomp.Connection(_brokerUri, _settings)
        End Function

    End Class

End Namespace

Namespace Stomp.Net.Stomp

    Friend Class Topic
        Implements ITopic

        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String Implements IDestination.Name
    End Class

    Friend Class Frame
        Public Property Command As String
        Public ReadOnly Property Headers As New Dictionary(Of String, String)
        Public Property Body As Byte() = New Byte() {}
    End Class

    Friend Class Connection
        Implements IConnection, ISession

        Private ReadOnly _brokerUri As Uri
        Private ReadOnly _settings As StompConnectionSettings
        Private ReadOnly _consumers As New List(Of MessageConsumer)
        Private ReadOnly _writeLock As New Object
        Private _client As TcpClient
        Private _stream As Stream
        Private _reader As Thread
        Private _closing As Boolean

        Public Event ExceptionListener(ByVal exception As Exception) Implements IConnection.ExceptionListener

        Public Sub New(ByVal brokerUri As Uri, ByVal settings As StompConnectionSettings)
            _brokerUri = brokerUri
            _settings = settings
        End Sub

        Public Function CreateSession() As ISession Implements IConnection.CreateSession
            Return Me
        End Function

        Public Function GetTopic(ByVal name As String) As ITopic Implements ISession.GetTopic
            Return New Topic(name)
        End Function

        Public Function CreateConsumer(ByVal destination As IDestination) As IMessageConsumer Implements ISession.CreateConsumer
            Dim consumer = New MessageConsumer(Me, CStr(_consumers.Count), "/topic/" & destination.Name)
            _consumers.Add(consumer)
            If _stream IsNot Nothing Then Subscribe(consumer)
            Return consumer
        End Function

        ''' <summary>
        ''' Connects, logs in and subscribes the consumers; a refused login throws IoException with the broker's message.
        ''' </summary>
        Public Sub Start() Implements IConnection.Start
            If _stream IsNot Nothing Then Exit Sub
            _client = New TcpClient(_brokerUri.Host, _brokerUri.Port)
            Dim stream As Stream = _client.GetStream()
            If _brokerUri.Scheme = "ssl" Then
                Dim ssl = New SslStream(stream)
                ssl.AuthenticateAsClient(_brokerUri.Host)
                stream = ssl
            End If
            _stream = stream
            Dim connect = New Frame With {.Command = "CONNECT"}
            connect.Headers("accept-version") = "1.2"
            connect.Headers("host") = _brokerUri.Host
            connect.Headers("heart-beat") = "0,0"
            If _settings.UserName IsNot Nothing Then connect.Headers("login") = _settings.UserName
            If _settings.Password IsNot Nothing Then connect.Headers("passcode") = _settings.Password
            Send(connect)
            Dim answer = ReadFrame()
            If answer Is Nothing OrElse answer.Command <> "CONNECTED" Then
                Dim message As String = Nothing
                If answer IsNot Nothing Then answer.Headers.TryGetValue("message", message)
                Throw New IoException("Connection refused by the broker: " & If(message, "no answer"))
            End If
            For Each consumer In _consumers
                Subscribe(consumer)
            Next
            _reader = New Thread(AddressOf ReadLoop) With {.IsBackground = True}
            _reader.Start()
        End Sub

        Public Sub Close() Implements IConnection.Close
            If _stream Is Nothing Then Exit Sub
            _closing = True
            Try
                Send(New Frame With {.Command = "DISCONNECT"})
            Catch ex As Exception
            End Try
            _stream.Dispose()
            _client.Close()
            _stream = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        Private Sub Subscribe(ByVal consumer As MessageConsumer)
            Dim frame = New Frame With {.Command = "SUBSCRIBE"}
            frame.Headers("id") = consumer.Id
            frame.Headers("destination") = consumer.Destination
            frame.Headers("ack") = AckHeader()
            Send(frame)
        End Sub

        Friend Sub Unsubscribe(ByVal consumer As MessageConsumer)
            _consumers.Remove(consumer)
            If _stream Is Nothing Then Exit Sub
            Dim frame = New Frame With {.Command = "UNSUBSCRIBE"}
            frame.Headers("id") = consumer.Id
            Send(frame)
        End Sub

        Friend Sub Acknowledge(ByVal ackId As String)
            If _settings.AcknowledgementMode = AcknowledgementMode.AutoAcknowledge Then Exit Sub
            Dim frame = New Frame With {.Command = "ACK"}
            frame.Headers("id") = ackId
            Send(frame)
        End Sub

        Private Function AckHeader() As String
            Select Case _settings.AcknowledgementMode
                Case AcknowledgementMode.IndividualAcknowledge
                    Return "client-individual"
                Case AcknowledgementMode.ClientAcknowledge
                    Return "client"
                Case Else
                    Return "auto"
            End Select
        End Function

        Private Sub ReadLoop()
            Try
                Do
                    Dim frame = ReadFrame()
                    If frame Is Nothing Then Throw New IoException("The broker closed the connection.")
                    If frame.Command = "ERROR" Then Throw New IoException("Broker error: " & frame.Headers("message"))
                    If frame.Command <> "MESSAGE" Then Continue Do
                    Dim consumer = _consumers.FirstOrDefault(Function(c) c.Id = frame.Headers("subscription"))
                    If consumer Is Nothing Then Continue Do
                    Dim ackId As String = Nothing
                    If Not frame.Headers.TryGetValue("ack", ackId) Then frame.Headers.TryGetValue("message-id", ackId)
                    consumer.Deliver(New BytesMessage(Me, ackId, frame.Body))
                Loop
            Catch ex As Exception
                If _closing Then Exit Sub
                RaiseEvent ExceptionListener(If(TypeOf ex Is IoException, ex, New IoException(ex.Message, ex)))
            End Try
        End Sub

        Private Sub Send(ByVal frame As Frame)
            Dim text = New StringBuilder(frame.Command).Append(vbLf)
            For Each header In frame.Headers
                text.Append(header.Key).Append(":"c).Append(header.Value).Append(vbLf)
            Next
            text.Append(vbLf)
            Dim bytes = Encoding.UTF8.GetBytes(text.ToString()).Concat(frame.Body).Concat(New Byte() {0}).ToArray()
            SyncLock _writeLock
                _stream.Write(bytes, 0, bytes.Length)
                _stream.Flush()
            End SyncLock
        End Sub

        ''' <summary>
        ''' Reads one frame, skipping heart-beat newlines; Nothing at the end of the stream.
        ''' </summary>
        Private Function ReadFrame() As Frame
            Dim line = ReadLine()
            While line IsNot Nothing AndAlso line.Length = 0
                line = ReadLine()
            End While
            If line Is Nothing Then Return Nothing
            Dim frame = New Frame With {.Command = line}
            line = ReadLine()
            While Not String.IsNullOrEmpty(line)
                Dim colon = line.IndexOf(":"c)
                If colon > 0 AndAlso Not frame.Headers.ContainsKey(line.Substring(0, colon)) Then
                    frame.Headers(line.Substring(0, colon)) = line.Substring(colon + 1)
                End If
                line = ReadLine()
            End While
            If line Is Nothing Then Return Nothing
            Dim body = New MemoryStream()
            Dim length As String = Nothing
            If frame.Headers.TryGetValue("content-length", length) Then
                For i = 1 To Integer.Parse(length)
                    Dim b = _stream.ReadByte()
                    If b < 0 Then Return Nothing
                    body.WriteByte(CByte(b))
                Next
                If _stream.ReadByte() < 0 Then Return Nothing
            Else
                Dim b = _stream.ReadByte()
                While b > 0
                    body.WriteByte(CByte(b))
                    b = _stream.ReadByte()
                End While
                If b < 0 Then Return Nothing
            End If
            frame.Body = body.ToArray()
            Return frame
        End Function

        Private Function ReadLine() As String
            Dim bytes = New MemoryStream()
            Dim b = _stream.ReadByte()
            While b >= 0 AndAlso b <> 10
                If b <> 13 Then bytes.WriteByte(CByte(b))
                b = _stream.ReadByte()
            End While
            If b < 0 Then Return Nothing
            Return Encoding.UTF8.GetString(bytes.ToArray())
        End Function

    End Class

    Friend Class MessageConsumer
        Implements IMessageConsumer

        Private ReadOnly _connection As Connection

        Public Event Listener(ByVal message As IBytesMessage) Implements IMessageConsumer.Listener

        Public Sub New(ByVal connection As Connection, ByVal id As String, ByVal destination As String)
            _connection = connection
            Me.Id = id
            Me.Destination = destination
        End Sub

        Public ReadOnly Property Id As String
        Public ReadOnly Property Destination As String

        Friend Sub Deliver(ByVal message As IBytesMessage)
            RaiseEvent Listener(message)
        End Sub

        Public Sub Close() Implements IMessageConsumer.Close
            _connection.Unsubscribe(Me)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    Friend Class BytesMessage
        Implements IBytesMessage

        Private ReadOnly _connection As Connection
        Private ReadOnly _ackId As String

        Public Sub New(ByVal connection As Connection, ByVal ackId As String, ByVal content As Byte())
            _connection = connection
            _ackId = ackId
            Me.Content = content
        End Sub

        Public ReadOnly Property Content As Byte() Implements IBytesMessage.Content

        Public Sub Acknowledge() Implements IBytesMessage.Acknowledge
            _connection.Acknowledge(_ackId)
        End Sub

    End Class

End Namespace
