' Wraps one STOMP connection to a broker. Connect opens a session, subscribes to the tenant's
' user-event topic and returns a wait handle that stays unset until CloseConnection runs. Each
' incoming byte message is decoded as UTF-8 JSON, acknowledged, deserialized into Message and
' passed to the message callback. An IoException from the exception listener or during message
' handling calls CloseConnection, which releases whoever is waiting on the handle.
#Region "import namespaces"
Imports System.Threading
Imports System.Text
Imports System.Diagnostics
Imports Stomp.Net
Imports Stomp.Net.Stomp
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
#End Region

Public Class MessageBusConnection

    Private Shared _nextId As Integer = 0

    Public Sub New(ByVal brokerUrl As String,
                   ByVal agentId As String,
                   ByVal agentPassword As String,
                   ByVal tenantId As String,
                   ByVal messageCallback As Action(Of Message),
                   ByVal logCallback As Action(Of String))

        _brokerUri = brokerUrl
        _agentId = agentId
        _password = agentPassword
        _messageCallback = messageCallback
        _logCallback = logCallback
        _tenantId = tenantId

    End Sub

    Public ReadOnly Property Id As Integer
        Get
            Return _Id
        End Get
    End Property

    Public ReadOnly Property LogCallback As Action(Of String)
        Get
            Return _logCallback
        End Get
    End Property

    Public ReadOnly Property Callback As Action(Of Message)
        Get
            Return _messageCallback
        End Get
    End Property

    Public ReadOnly Property BrokerUri As String
        Get
            Return _brokerUri
        End Get
    End Property

    Public ReadOnly Property AgentId As String
        Get
            Return _agentId
        End Get
    End Property

    Public ReadOnly Property TenantId As String
        Get
            Return _tenantId
        End Get
    End Property

    Public ReadOnly Property Password As String
        Get
            Return _password
        End Get
    End Property

    Private WithEvents _connection As IConnection
    Private WithEvents _consumer As IMessageConsumer
    Private _waitHandle As ManualResetEvent
    Private _brokerUri As String
    Private _agentId As String
    Private _tenantId As String
    Private _password As String
    Private _messageCallback As Action(Of Message)
    Private _logCallback As Action(Of String)
    ''' <summary>
    ''' This initializer runs for each new instance, and Interlocked.Increment on the shared counter
    ''' gives the first connection Id 1, the next 2, even across threads.
    ''' </summary>
    Private _Id As Integer = System.Threading.Interlocked.Increment(_nextId)

    Public Function Connect() As WaitHandle

        Dim settings = New StompConnectionSettings()
        _waitHandle = New ManualResetEvent(False)
        settings.UserName = _agentId
        settings.Password = _password
        ' With individual acknowledgement each message is acknowledged separately, which the
        ' listener does per message.
        settings.AcknowledgementMode = AcknowledgementMode.IndividualAcknowledge

        ' Create a ConnectionFactory and use it to create the connection
        Dim factory = New ConnectionFactory(_brokerUri, settings)
        _connection = factory.CreateConnection()

        ' Create the Session and use it to create a new topic and message consumer
        Dim session As ISession = _connection.CreateSession()
        ' For tenant T1 the topic is 3dsevents.T1.3DSpace.user.
        Dim destination As ITopic = session.GetTopic(String.Format("3dsevents.{0}.3DSpace.user", _tenantId))
        _consumer = session.CreateConsumer(destination)

        ' Start the connection
        _connection.Start()

        ' The handle was created unset and only CloseConnection sets it, so a caller's WaitOne
        ' blocks until shutdown.
        Return _waitHandle

    End Function

    Public Sub CloseConnection()

        ' Each resource is copied to a local and its field cleared before closing, so a later call
        ' finds Nothing and skips it.
        If Not _consumer Is Nothing Then
            Dim consumer = _consumer
            _consumer = Nothing
            consumer.Close()
            consumer.Dispose()
        End If

        If Not _connection Is Nothing Then
            Dim connection = _connection
            _connection = Nothing
            connection.Close()
            connection.Dispose()
        End If

        ' Setting the handle last wakes the waiting thread only after the consumer and connection
        ' are closed.
        If Not _waitHandle Is Nothing Then
            Dim waitHandle = _waitHandle
            _waitHandle = Nothing
            waitHandle.Set()
        End If

    End Sub

    Private Sub _connection_ExceptionListener(ByVal ex As System.Exception) Handles _connection.ExceptionListener
        ' Only IO failures tear the connection down; every exception is still traced.
        If TypeOf ex Is IoException Then
            CloseConnection()
        End If
        Trace.WriteLine(ex)
    End Sub

    ' This event handler is invoked on a separate thread so we're sure not to block
    Private Sub _consumer_Listener(message As IBytesMessage) Handles _consumer.Listener
        If message Is Nothing Then Exit Sub
        Try
            Dim msgBody As String = Encoding.UTF8.GetString(message.Content)
            ' Parsing throws on a body that is not JSON before the acknowledge runs, so such a
            ' message reaches the catch unacknowledged.
            Trace.WriteLine(JObject.Parse(msgBody))
            ' Acknowledge message delivery
            message.Acknowledge()
            Dim result = JsonConvert.DeserializeObject(Of Message)(msgBody)
            _messageCallback.Invoke(result)
        Catch ex As IoException
            CloseConnection()
        Catch ex As Exception
            Trace.TraceError("Error processing message: " & ex.Message)
        End Try
    End Sub

End Class
