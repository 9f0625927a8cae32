' Command engine that sends commands over a duplex WCF channel to an add-in, but runs locally any
' command the application can create itself. RunTasks must connect first: it creates the channel
' and retries until a Ping is answered through the PingReply callback, then starts the base tasks
' and clears the channel once they all finish. For a remote command, ExecuteCommand sends it and
' polls two wait handles that the Completed and Failed callbacks set. The callbacks also overwrite
' the shared current-command field, and ExecuteCommand returns whatever value that field holds
' last.
Imports System.Configuration
Imports System.ServiceModel
Imports System.ServiceModel.Configuration
Imports System.Threading
Imports SolbeLia.Interfaces.Cad
Imports System.Reactive.Linq

Public Class RemoteCommandEngine
    Inherits CommandEngine
    Implements Rpc.Interfaces.ICallback

    Private Const AutomateWorksAddInGuid As String = "4307C0F5-5ABA-19A6-618C-A9D0ADAB1217"

    Private _channel As Rpc.Interfaces.IAutomateWorksRpcService
    ''' <summary>
    ''' Set by PingReply; because it is auto-reset, each successful wait consumes one reply.
    ''' </summary>
    Private _pingCompleted As AutoResetEvent = New AutoResetEvent(False)

    ''' <summary>
    ''' Written by ExecuteCommand and by every callback; there is one slot, so it holds whichever
    ''' command was written last.
    ''' </summary>
    Private _currentCommand As Command

    ''' <summary>
    ''' Set by Completed and Failed respectively; these are auto-reset events, so one wait releases
    ''' one signal.
    ''' </summary>
    Private _completed As AutoResetEvent = New AutoResetEvent(False)
    Private _failed As AutoResetEvent = New AutoResetEvent(False)

    Public Sub New(ByVal application As Application, ByVal source As CommandSource, usageRecorder As UsageRecorder, Optional ByVal prepareCommmand As Func(Of Command, Command) = Nothing)
        MyBase.New(application, source, prepareCommmand, usageRecorder)
    End Sub

    Public Overrides Function RunTasks(token As CancellationToken) As Task()
        Dim configuration = RpcService.GetConfiguration
        ' The engine itself is the callback object, so the add-in's replies arrive at PingReply,
        ' Started, Completed and Failed.
        Dim cf As New ConfigurationDuplexChannelFactory(Of Rpc.Interfaces.IAutomateWorksRpcService)(Me, "AutomateWorksRpcService", Nothing, configuration)

        ' The loop ends when a ping is answered or cancellation is requested; if the token is
        ' cancelled first, the base tasks still start, with no channel opened.
        While Not token.IsCancellationRequested
            Try
                Trace.WriteLine("Opening RPC channel...", Me.GetType.Name)
                _channel = cf.CreateChannel()

                Trace.WriteLine("Calling Ping...", Me.GetType.Name)
                _channel.Ping()
                ' The reply comes back through the callback rather than as Ping's return value, so
                ' this waits up to 1000 ms for PingReply.
                If _pingCompleted.WaitOne(1000) Then
                    Trace.WriteLine("Ping completed.", Me.GetType.Name)
                    Exit While
                End If
                ' No reply within the second is not retried: this exception falls into the general
                ' catch below, which rethrows it.
                Throw New RpcPingFailedException("Ping did not reply.")

            Catch ex As EndpointNotFoundException
                Trace.WriteLine("Failed to initialize RPC channel: Endpoint not found.", Me.GetType.Name)
                ' Only EndpointNotFoundException is retried, after a one-second pause, until the
                ' token is cancelled.
                Thread.Sleep(1000)
            Catch ex As Exception
                Trace.WriteLine("Failed to initialize RPC channel: " & ex.Message, Me.GetType.Name)
                ' Any other failure, including the ping timeout, ends RunTasks with that
                ' exception.
                Throw
            End Try

        End While

        Dim items = MyBase.RunTasks(token)
        ' The continuation is not awaited: the tasks are returned at once, and the channel is
        ' cleared after all of them end, whether they succeed or fail.
        Task.WhenAll(items).ContinueWith(
            Sub()
                Trace.WriteLine("Closing RPC channel.", Me.GetType.Name)
                _channel = Nothing
            End Sub)
        Return items
    End Function

    Public Sub PingReply() Implements Rpc.Interfaces.ICallback.PingReply
        Trace.WriteLine("Ping reply received.", Me.GetType.Name)
        ' Releases the WaitOne in RunTasks.
        _pingCompleted.Set()
    End Sub


    Private Function IsLocalCommand(ByVal info As Command) As Boolean
        ' A command counts as local when Application.CreateCommand returns something other than
        ' Nothing for it.
        Return Application.CreateCommand(info) IsNot Nothing
    End Function

    Protected Overrides Function ExecuteCommand(info As Command, token As CancellationToken) As Command

        Trace.WriteLine("Enqueuing command: " & info.ToString(), Me.GetType.Name)

        ' The base step runs for local and remote commands alike, and its result is what gets
        ' classified and sent.
        info = MyBase.ExecuteCommand(info, token)

        If IsLocalCommand(info) Then
            Return ExecuteLocalCommand(info, token)
        End If

        ' Set before sending, so the field still holds this command if no callback arrives.
        _currentCommand = info

        _channel.StartExecutingCommand(info)

        ' Polls every 100 ms so that cancellation is noticed; if the token is cancelled, the loop
        ' stops without a reply, still logs completion and returns the field.
        Do
        Loop Until WaitHandle.WaitAny({_completed, _failed}, 100) <> WaitHandle.WaitTimeout Or token.IsCancellationRequested

        Trace.WriteLine("Add-in completed executing command: " & info.ToString(), Me.GetType.Name)

        ' When a callback arrived, this is the add-in's copy (for example, the Failed command
        ' carrying its Exception) rather than the command that was sent.
        Return _currentCommand

    End Function

    Private Sub Completed(ByVal info As Command) Implements Rpc.Interfaces.ICallback.Completed
        Trace.WriteLine("Remote run executed: " & info.ToString(), Me.GetType.Name)
        ' Stored before the event is set, so the waiting ExecuteCommand returns the add-in's
        ' version.
        _currentCommand = info
        _completed.Set()
        OnCommandExecuted(New CommandEventArgs(info))
    End Sub

    ''' <summary>
    ''' The exception arrives as a serialized string and is attached to the command before the
    ''' waiting ExecuteCommand is signalled and the failure event is raised.
    ''' </summary>
    Private Sub Failed(ByVal info As Command, ByVal exceptionTypeName As String, ByVal serializedException As String) Implements Rpc.Interfaces.ICallback.Failed
        Trace.WriteLine("Remote run failed: " & info.ToString(), Me.GetType.Name)
        _currentCommand = info
        ' Always deserialized as Exception; exceptionTypeName is not read here.
        Dim ex = Rpc.Interfaces.Serializer.Deserialize(Of Exception)(serializedException)
        info.Exception = ex
        _failed.Set()
        OnCommandFailed(New CommandFailedEventArgs(info, ex))
    End Sub

    Private Sub Started(info As Command) Implements Rpc.Interfaces.ICallback.Started
        Trace.WriteLine("Remote run started: " & info.ToString(), Me.GetType.Name)
        ' This only updates the field and raises the executing event; it sets no wait handle, so
        ' ExecuteCommand keeps waiting.
        _currentCommand = info
        OnCommandExecuting(New CommandEventArgs(info))
    End Sub

    Public Sub CloseCadSession()
        ' Asks DocumentContextService to destroy the CadSession context; nothing in this class
        ' calls this method.
        DocumentContextService.RequestDestroyContext(DocumentContextType.CadSession)
    End Sub

    Public Sub CleanUp()
    End Sub
End Class
