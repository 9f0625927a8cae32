' Receives duplex callbacks from the workflow activity service and turns them into a result that a
' waiting caller can read. The service calls the On* methods. The abort, completion and exception
' callbacks set the cancel flag and message, then mark the activity completed. Progress and start
' callbacks only relay text to the optional operation. The caller's thread meanwhile sits in
' WaitForCompletion, polling IsCompleted or stopping on Token cancellation. Client and Factory are
' assigned from outside, and CloseConnection releases them.
Imports SolbeLia.SolidWorks.EpdmAddin.ObveVikService
Imports SolbeLia.SolidWorks.EpdmAddinUserInterface
Imports System.ServiceModel
Imports System.Threading
Imports System.ServiceModel.Configuration

''' <summary>
''' Plain data handed back to the waiter: whether the activity ended cancelled, its text, and
''' whether the caller's token stopped the wait.
''' </summary>
Public Class CallbackResult
    Public Property Cancel As Boolean
    Public Property Message As String
    Public Property CanceledByUser As Boolean
End Class

''' <summary>
''' T is the result type CreateResult produces; subclasses override CreateResult to fill their own
''' CallbackResult subclass.
''' </summary>
Public Class CallbackBase(Of T As CallbackResult)
    Implements IWorkflowActivityServiceCallback

    Public Property ActivityId As Guid
    ''' <summary>
    ''' When False, a cancelled token only stops the waiting; nothing asks the service to abort the
    ''' activity.
    ''' </summary>
    Public Property CanAbort As Boolean = False

    Public Property Log As Log

    Private _port As Int32
    Private _operation As RunActionOperation
    Private _client As IWorkflowActivityServiceChannel
    Private _factory As ConfigurationDuplexChannelFactory(Of IWorkflowActivityServiceChannel)

    Private _onCompleted As Action
    Private _message As String
    Private _cancel As Boolean
    ''' <summary>
    ''' Set last by each terminal callback, after a memory barrier, so a thread that sees True also
    ''' sees the final _cancel and _message.
    ''' </summary>
    Private _isCompleted As Boolean

    Friend Property Operation As RunActionOperation
        Get
            Return _operation
        End Get
        Set(value As RunActionOperation)
            _operation = value
        End Set
    End Property

    Public Property Client As IWorkflowActivityServiceChannel
        Get
            Return _client
        End Get
        Set(value As IWorkflowActivityServiceChannel)
            _client = value
        End Set
    End Property

    Public Property Factory As ConfigurationDuplexChannelFactory(Of IWorkflowActivityServiceChannel)
        Get
            Return _factory
        End Get
        Set(value As ConfigurationDuplexChannelFactory(Of IWorkflowActivityServiceChannel))
            _factory = value
        End Set
    End Property

    Sub New(port As Int32)
        Init(Nothing, Nothing, port)
    End Sub

    Sub New(onCompleted As Action, operation As RunActionOperation, port As Int32)
        Init(onCompleted, operation, port)
    End Sub

    Sub New(operation As RunActionOperation, port As Int32)
        Init(Nothing, operation, port)
    End Sub

    Sub New(onCompleted As Action, port As Int32)
        Init(onCompleted, Nothing, port)
    End Sub

    ''' <summary>
    ''' Every constructor routes here; onCompleted and operation may be Nothing, and each later use
    ''' of them checks for that.
    ''' </summary>
    Private Sub Init(onCompleted As Action, operation As RunActionOperation, port As Int32)
        _isCompleted = False
        _cancel = False
        _onCompleted = onCompleted
        _operation = operation
        _port = port
    End Sub

    ''' <summary>
    ''' Only an opened channel is closed gracefully, after unregistering the listener unless
    ''' callbackId is Guid.Empty; a faulted channel is aborted because Close would throw on it;
    ''' other states are left alone. The factory is closed whenever one is set.
    ''' </summary>
    Public Overridable Sub CloseConnection(callbackId As Guid)

        If _client IsNot Nothing AndAlso _client.State = CommunicationState.Opened Then
            If Not callbackId.Equals(Guid.Empty) Then
                _client.UnregisterListener(callbackId)
            End If
            _client.Close()
        ElseIf _client IsNot Nothing AndAlso _client.State = CommunicationState.Faulted Then
            _client.Abort()
        End If
        If _factory IsNot Nothing Then
            _factory.Close()
        End If
    End Sub

    Public ReadOnly Property Message As String
        Get
            Return _message
        End Get
    End Property

    Public ReadOnly Property Cancel As Boolean
        Get
            Return _cancel
        End Get
    End Property

    Public ReadOnly Property IsCompleted As Boolean
        Get
            Return _isCompleted
        End Get
    End Property

    ''' <summary>
    ''' If never set, this is the default token, which is never cancelled, so the wait ends only on
    ''' a terminal callback.
    ''' </summary>
    Property Token As CancellationToken

    ''' <summary>
    ''' Blocks the calling thread, checking every 50 ms, until a terminal callback arrives or Token
    ''' is cancelled. On cancellation the loop exits even without a callback, so the result holds
    ''' whatever _cancel and _message were then. With CanAbort set, it first asks the service to
    ''' abort ActivityId, and an exception from that call reaches the caller.
    ''' </summary>
    Public Function WaitForCompletion() As T
        Log.AppendLineSeparator()
        Log.AppendCallerName("WaitForCompletion")
        While Not IsCompleted
            If Token.IsCancellationRequested Then
                Log.AppendLine("Cancellation requested. Can abort: {0}", CanAbort)
                If CanAbort Then
                    Try
                        Log.AppendLine("Aborting activity: {0}", ActivityId.ToString)
                        Dim result = ServiceHelper.AbortActivity(ActivityId, _operation, Log, _port)
                        Log.AppendLine("Abort result: {0}", result)
                    Catch ex As Exception
                        Log.AppendLine("Abort threw an exception: {0}", ex.Message)
                        Throw ex
                    End Try
                End If
                Exit While
            End If
            Threading.Thread.Sleep(50)
        End While

        Return CreateResult()

    End Function

    ''' <summary>
    ''' CanceledByUser is read from the token at call time, separately from the service-reported
    ''' cancel flag.
    ''' </summary>
    Public Overridable Function CreateResult() As T
        Return New CallbackResult With {.CanceledByUser = Token.IsCancellationRequested, .Cancel = _cancel, .Message = _message}
    End Function

    Public Overridable Sub OnActivityAborted(id As Guid) Implements IWorkflowActivityServiceCallback.OnActivityAborted
        _cancel = True
        _message = String.Format("Aborted {0}", id.ToString)
        If Not _operation Is Nothing Then
            _operation.Message = "Activity aborted"

        End If
        ' Orders the writes above before the completion flag, so WaitForCompletion on another
        ' thread never sees completion with stale message or cancel values.
        Thread.MemoryBarrier()
        _isCompleted = True
    End Sub

    ''' <summary>
    ''' The onCompleted action runs before any state changes; if it throws, the activity is never
    ''' marked completed.
    ''' </summary>
    Public Overridable Sub OnActivityCompleted(id As Guid, isMarkedAsCancelled As Boolean, message As String, taskVariables As Dictionary(Of String, String)) Implements IWorkflowActivityServiceCallback.OnActivityCompleted
        If _onCompleted IsNot Nothing Then
            _onCompleted.Invoke()
        End If

        ' Here Cancel follows the service's flag, whereas abort and exception always force it
        ' True.
        _cancel = isMarkedAsCancelled
        Dim ops = String.Empty

        If isMarkedAsCancelled Then
            _message = String.Format("Completed (marked as cancelled) {0}: {1}", id.ToString, message)
            ops = "Activity completed (marked as cancelled)"

        Else
            _message = String.Format("Completed {0}: {1}", id.ToString, message)
            ops = "Activity completed"

        End If
        If Not _operation Is Nothing Then
            _operation.Message = ops
        End If
        Thread.MemoryBarrier()
        _isCompleted = True
    End Sub

    ''' <summary>
    ''' An activity exception ends the wait with Cancel True, and the service's text appears in both
    ''' the result message and the operation.
    ''' </summary>
    Public Overridable Sub OnActivityException(id As Guid, exceptionMessage As String) Implements IWorkflowActivityServiceCallback.OnActivityException
        _cancel = True
        _message = String.Format("Activity {0} exception: {1}", id.ToString, exceptionMessage)
        If Not _operation Is Nothing Then
            _operation.Message = String.Format("Exception: {0}", exceptionMessage)
        End If
        Thread.MemoryBarrier()
        _isCompleted = True
    End Sub

    ''' <summary>
    ''' Progress and start only pass text to the operation and leave completion unset, so the waiter
    ''' keeps polling.
    ''' </summary>
    Public Overridable Sub OnActivityProgress(id As Guid, message As String) Implements IWorkflowActivityServiceCallback.OnActivityProgress
        If Not _operation Is Nothing Then
            _operation.Message = message
        End If
    End Sub

    Public Overridable Sub OnActivityStarted(id As Guid) Implements IWorkflowActivityServiceCallback.OnActivityStarted
        If Not _operation Is Nothing Then
            _operation.Message = String.Format("Activity started")
        End If
    End Sub
End Class
