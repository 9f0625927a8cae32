#Region "import namespaces"
Imports System.Threading
Imports System.Threading.Tasks
#End Region

Public Class EventListener

    Private _messageCallback As Action(Of Message)
    Private _logCallback As Action(Of String)
    Private _settings As ConnectionSettings
    Private _cancellationToken As CancellationTokenSource
    Private _currentConnection As MessageBusConnection

    Public ReadOnly Property NewProperty As ConnectionSettings
        Get
            Return _settings
        End Get
    End Property

    Public Sub New(ByVal settings As ConnectionSettings,
                   ByVal messageCallback As Action(Of Message),
                   ByVal logCallback As Action(Of String))
        _settings = settings
        _messageCallback = messageCallback
        _logCallback = logCallback
    End Sub

    ''' <summary>
    ''' Returns at once, because the loop runs on a task that is never awaited. Exceptions escaping
    ''' the loop go unobserved. Each call creates a new token source, and CloseConnection cancels
    ''' only the latest one.
    ''' </summary>
    Public Sub OpenConnection()

        ' Create a new instance of a cancellation token
        _cancellationToken = New CancellationTokenSource()

        ' Call a method to start the message bus on a new thread
        Dim task = New Task(Sub()
                                LoopConnections(_cancellationToken.Token)
                            End Sub)

        ' Start execution of the new thread
        task.Start()

    End Sub

    ''' <summary>
    ''' Cancellation is checked only between connections. An open connection ends only when its wait
    ''' handle is set, by an IO error or by CloseConnection.
    ''' </summary>
    Private Sub LoopConnections(ByVal token As CancellationToken)

        ' Enumerate over configured connnection Uri's, create a connection for each
        '
        For Each brokerUri As Uri In _settings.LoopBrokerUrisForever()

            'Check if a cancellation has been requested
            If token.IsCancellationRequested Then
                Exit Sub
            End If

            Dim _connection = New MessageBusConnection(brokerUri.ToString(),
                                                       _settings.AgentId,
                                                       _settings.Password,
                                                       _settings.TenantId,
                                                       _messageCallback,
                                                       _logCallback)
            ' Published before Connect so that CloseConnection can reach a connection that is
            ' still connecting or waiting.
            _currentConnection = _connection
            _logCallback.Invoke(String.Format("Connection {0}: Connecting to broker {1}...", _connection.Id, brokerUri))

            Try

                ' Create a new connection, open the channel, and wait for shutdown
                Dim closeWaitHandle As System.Threading.WaitHandle = _connection.Connect()
                _logCallback.Invoke(String.Format("Connection {0}: Broker {1} connected.", _connection.Id, brokerUri))

                ' The handle will be set once the connection is closed, or the server is shutdown
                ' or there is an Io error on the socket.
                closeWaitHandle.WaitOne()
                _logCallback.Invoke(String.Format("Connection {0}: Connection to broker {1} closed.", _connection.Id, brokerUri))

            Catch ex As System.Exception
                _logCallback.Invoke(String.Format("Connection {0}: Connection to {1} failed: {2}", _connection.Id, brokerUri, ex.Message))
            End Try

            ' Runs after both success and failure, so a partly opened connection is released.
            ' After an IO-triggered close it does nothing, because the fields were already
            ' cleared.
            Try
                _connection.CloseConnection()
            Catch eex As System.Exception
                _logCallback.Invoke(String.Format("Connection {0}: Error closing connection: {1}", _connection.Id, eex.Message))
            End Try

        Next

    End Sub

    Public Sub CloseConnection()
        If _cancellationToken Is Nothing Then Exit Sub
        ' Cancel before closing. Closing releases WaitOne, and the loop must then see the request
        ' and exit instead of connecting to the next broker.
        _cancellationToken.Cancel()
        If _currentConnection Is Nothing Then Exit Sub
        _currentConnection.CloseConnection()
    End Sub

End Class
