Imports System.Threading
Imports System.Threading.Tasks
Imports SolbeLia.Interfaces.Cad

''' <summary>
''' Runs the commands of a source one after another on a worker task. Each command gets the
''' registered default values and the object handles of earlier commands, is executed by the
''' derived engine and is written back to the source with its state. A failed command stops the
''' run when it says so; one that ignores errors does not count as a failure.
''' </summary>
Public MustInherit Class CommandEngine
    Inherits CommandEngineBase

    Private ReadOnly _application As Application
    Private ReadOnly _source As CommandSource
    Private ReadOnly _prepareCommand As Func(Of Command, Command)
    Private ReadOnly _usageRecorder As UsageRecorder

    Protected Sub New(application As Application, source As CommandSource, prepareCommand As Func(Of Command, Command), usageRecorder As UsageRecorder)
        MyBase.New()
        _application = application
        _source = source
        _prepareCommand = prepareCommand
        _usageRecorder = usageRecorder
    End Sub

    Public ReadOnly Property Application As Application
        Get
            Return _application
        End Get
    End Property

    Public ReadOnly Property Source As CommandSource
        Get
            Return _source
        End Get
    End Property

    Public ReadOnly Property UsageRecorder As UsageRecorder
        Get
            Return _usageRecorder
        End Get
    End Property

    Public Overrides ReadOnly Property DocumentContextService As IDocumentContextService
        Get
            Return _application.GetService(Of IDocumentContextService)()
        End Get
    End Property

    ''' <summary>
    ''' Starts the run; the one task returned ends when the run has completed.
    ''' </summary>
    Public Overrides Function RunTasks(token As CancellationToken) As Task()
        Return {Task.Factory.StartNew(Sub() Run(token), CancellationToken.None, TaskCreationOptions.LongRunning, TaskScheduler.Default)}
    End Function

    Private Sub Run(token As CancellationToken)
        Dim success As Boolean = True
        Dim message As String = String.Empty
        OnStarted(EventArgs.Empty)
        Dim recording As IDisposable = If(_usageRecorder Is Nothing, Nothing, _usageRecorder.StartRecording())
        Try
            _source.Open()
            _source.Validate()
            _source.Prepare()
            Using enumerator = _source.CreateEnumerator(token)
                While Not token.IsCancellationRequested AndAlso enumerator.MoveNext()
                    Dim info As Command = enumerator.Current
                    If info Is Nothing OrElse info.IsDisabled Then Continue While
                    If Not RunCommand(info, token) Then
                        success = False
                        message = String.Format("Command {0} failed.", info.Index)
                        If info.StopOnError Then Exit While
                    End If
                End While
            End Using
            If token.IsCancellationRequested Then
                success = False
                message = "Cancelled."
            End If
        Catch ex As Exception
            success = False
            message = ex.Message
            If _usageRecorder IsNot Nothing Then _usageRecorder.UnhandledException(ex)
            OnUnhandledException(New UnhandledExceptionEventArgs(ex, False))
        Finally
            DisposeHandles()
            If recording IsNot Nothing Then recording.Dispose()
        End Try
        OnCompleted(New CommandEngineCompletedEventArgs(success, message))
    End Sub

    ''' <summary>
    ''' Runs one command and writes it back to the source; False when it failed and does not
    ''' ignore errors.
    ''' </summary>
    Private Function RunCommand(info As Command, token As CancellationToken) As Boolean
        info.Engine = Me
        If _prepareCommand IsNot Nothing Then info = _prepareCommand(info)
        info.DateCreated = DateTime.Now
        OnNewCommand(New CommandEventArgs(info))
        _application.SubmitFeed(New CommandCreatedFeed(Me, info))
        If _usageRecorder IsNot Nothing Then _usageRecorder.CommandCreated(info)
        Try
            info.Exception = Nothing
            info.State = CommandState.Executing
            info.DateStarted = DateTime.Now
            OnCommandExecuting(New CommandEventArgs(info))
            _application.SubmitFeed(New CommandExecutingFeed(Me, info))
            If _usageRecorder IsNot Nothing Then _usageRecorder.StartedExecutingCommand(info)
            Dim executing As IDisposable = If(_usageRecorder Is Nothing, Nothing, _usageRecorder.ExecutingCommand(info))
            Try
                info = ExecuteCommand(info, token)
            Finally
                If executing IsNot Nothing Then executing.Dispose()
            End Try
            If info.Exception IsNot Nothing Then
                info.State = CommandState.Failed
                _source.UpdateSource(info)
                Return info.IgnoreErrors
            End If
            info.State = CommandState.Executed
            info.DateExecuted = DateTime.Now
            OnCommandExecuted(New CommandEventArgs(info))
            _application.SubmitFeed(New CommandExecutedFeed(Me, info))
            If info.PostExecutionWaitTime > 0 Then token.WaitHandle.WaitOne(info.PostExecutionWaitTime)
            info.DateCompleted = DateTime.Now
            OnCommandCompleted(New CommandEventArgs(info))
            _application.SubmitFeed(New CommandCompletedFeed(Me, info))
            If _usageRecorder IsNot Nothing Then _usageRecorder.CompletedExecutingCommand(info)
            _source.UpdateSource(info)
            Return True
        Catch ex As Exception
            info.State = CommandState.Failed
            info.Exception = ex
            OnCommandFailed(New CommandFailedEventArgs(info, ex))
            _application.SubmitFeed(New CommandFailedFeed(Me, info))
            _source.UpdateSource(info)
            Return info.IgnoreErrors
        End Try
    End Function

    ''' <summary>
    ''' Prepares the command for execution: the registered default values and the objects earlier
    ''' commands left under the handles it names. Derived engines execute the command it returns.
    ''' </summary>
    Protected Overridable Function ExecuteCommand(info As Command, token As CancellationToken) As Command
        ApplyDefaultValues(info)
        PrepareHandles(info)
        Return info
    End Function

    ''' <summary>
    ''' Executes a step in this process, within its timeout when it has one, and keeps the
    ''' objects it leaves under its handles.
    ''' </summary>
    Protected Function ExecuteLocalCommand(info As Command, token As CancellationToken) As Command
        Dim implementation As CommandImplementation = If(_application.CreateCommand(info), CreateCommand(info))
        If implementation Is Nothing Then
            Throw New CommandFailedException(String.Format("Command {0} cannot be run here.", info.TypeName), info)
        End If
        Using implementation
            If info.Timeout > 0 Then
                Using timeout As CancellationTokenSource = CancellationTokenSource.CreateLinkedTokenSource(token)
                    timeout.CancelAfter(info.Timeout)
                    implementation.Execute(timeout.Token)
                    If timeout.IsCancellationRequested AndAlso Not token.IsCancellationRequested Then
                        Throw New CommandTimeoutException(String.Format("Command {0} timed out.", info.Index), info)
                    End If
                End Using
            Else
                implementation.Execute(token)
            End If
        End Using
        GetHandles(info)
        Return info
    End Function

End Class
