' Runs posted delegates on a dedicated background thread that has its own dispatcher, and tracks
' them in an observable list. The constructor captures the creating thread's dispatcher as the UI
' dispatcher, then starts the worker thread and blocks until that thread's dispatcher exists. Each
' BeginInvoke posts to the worker, hooks Completed and Aborted, and lists a wrapper; either event
' unhooks the operation and removes it. Every list change is marshaled to the UI thread.
Imports System.Threading
Imports System.Windows
Imports System.Windows.Forms
Imports System.Windows.Threading
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Public Class MessagePump
    Private _threadName As String
    Private _uiDispatcher As Dispatcher
    Private WithEvents _jobDispatcher As Dispatcher
    Private _messagePumpThread As Thread
    Private _pendingOperations As New PendingOperationCollection
    ''' <summary>
    ''' The worker thread sets this once _jobDispatcher is stored; the constructor waits on it, so
    ''' BeginInvoke can be used as soon as construction returns.
    ''' </summary>
    Private _jobDispatcherReady As New ManualResetEvent(False)


#Region "Constructors"
    Public Sub New()
        Me.New(String.Empty)
    End Sub
    ''' <summary>
    ''' Must run on the thread whose dispatcher should see PendingOperations changes;
    ''' CurrentDispatcher creates a dispatcher for a thread that lacks one.
    ''' </summary>
    Public Sub New(threadName As String)
        _threadName = threadName
        _uiDispatcher = Dispatcher.CurrentDispatcher
        StartMessagePump()
    End Sub
#End Region

#Region "Message Queue Management Related"
    Private ReadOnly Property ThreadName() As String
        Get
            Return _threadName
        End Get
    End Property
    Public ReadOnly Property UiDispatcher() As Dispatcher
        Get
            Return _uiDispatcher
        End Get
    End Property
    Private ReadOnly Property JobDispatcher() As Dispatcher
        Get
            Return _jobDispatcher
        End Get
    End Property    

    ''' <summary>
    ''' Runs on the worker thread: CurrentDispatcher here creates that thread's dispatcher, and
    ''' Application.Run starts a message loop that keeps the thread pumping so posted work gets
    ''' executed.
    ''' </summary>
    Private Sub InvokeDispatcher()
        _jobDispatcher = Dispatcher.CurrentDispatcher
        _jobDispatcherReady.Set()
        Try
            System.Windows.Forms.Application.Run()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Function StartMessagePump() As Thread
        ' Create Thread that will be used for message pump processing
        Dim t As New System.Threading.Thread(AddressOf InvokeDispatcher)
        ' As a background thread, it won't keep the process alive once the foreground threads end.
        t.IsBackground = True
        t.Name = _threadName
        t.Start()
        _jobDispatcherReady.WaitOne()
        Return t
    End Function
#End Region

#Region "Posting Work"
    ''' <summary>
    ''' Posts at Normal priority with no arguments; the other overloads add arguments, a priority,
    ''' or both, and all of them register the operation the same way.
    ''' </summary>
    Public Function BeginInvoke(method As [Delegate], description As String) As DispatcherOperation
        Dim o = _jobDispatcher.BeginInvoke(method)
        AddHandler o.Completed, AddressOf OnDispatcherOperationCompleted
        AddHandler o.Aborted, AddressOf OnDispatcherOperationAborted
        AddOperation(New DispatcherOperationWrapper(o, description))
        Return o
    End Function

    Public Function BeginInvoke(method As [Delegate], args() As Object, description As String) As DispatcherOperation
        Dim o = _jobDispatcher.BeginInvoke(method, args)
        AddHandler o.Completed, AddressOf OnDispatcherOperationCompleted
        AddHandler o.Aborted, AddressOf OnDispatcherOperationAborted
        AddOperation(New DispatcherOperationWrapper(o, description))
        Return o
    End Function

    Public Function BeginInvoke(priority As System.Windows.Threading.DispatcherPriority, method As [Delegate], args() As Object, description As String) As DispatcherOperation
        Dim o = _jobDispatcher.BeginInvoke(method, priority, args)
        AddHandler o.Completed, AddressOf OnDispatcherOperationCompleted
        AddHandler o.Aborted, AddressOf OnDispatcherOperationAborted
        AddOperation(New DispatcherOperationWrapper(o, description))
        Return o
    End Function
    Public Function BeginInvoke(priority As System.Windows.Threading.DispatcherPriority, method As [Delegate], description As String) As DispatcherOperation
        Dim o = _jobDispatcher.BeginInvoke(priority, method)
        AddHandler o.Completed, AddressOf OnDispatcherOperationCompleted
        AddHandler o.Aborted, AddressOf OnDispatcherOperationAborted
        AddOperation(New DispatcherOperationWrapper(o, description))
        Return o
    End Function


#Region "Posting event handlers"
    Private Sub OnDispatcherOperationCompleted(sender As Object, e As EventArgs)
        Dim dop = CType(sender, DispatcherOperation)
        RemoveHandler dop.Completed, AddressOf OnDispatcherOperationCompleted
        RemoveHandler dop.Aborted, AddressOf OnDispatcherOperationAborted
        RemoveOperation(dop)
    End Sub

    ''' <summary>
    ''' Abort and completion both end an operation, so both handlers unhook it and remove it;
    ''' RemoveOperation marshals to the UI thread whichever thread raised the event.
    ''' </summary>
    Private Sub OnDispatcherOperationAborted(sender As Object, e As EventArgs)
        Dim dop = CType(sender, DispatcherOperation)
        RemoveHandler dop.Completed, AddressOf OnDispatcherOperationCompleted
        RemoveHandler dop.Aborted, AddressOf OnDispatcherOperationAborted
        RemoveOperation(dop)
    End Sub

#End Region

    Public ReadOnly Property PendingOperations() As ObservableCollection(Of DispatcherOperationWrapper)
        Get
            Return _pendingOperations
        End Get
    End Property

    ''' <summary>
    ''' Invoke is synchronous, so the posting thread waits until the UI thread has added the
    ''' wrapper; the re-call then runs on the UI thread and takes the first branch.
    ''' </summary>
    Private Sub AddOperation(o As DispatcherOperationWrapper)
        If Thread.CurrentThread Is _uiDispatcher.Thread Then
            _pendingOperations.Add(o)
        Else
            _uiDispatcher.Invoke(New Action(Of DispatcherOperationWrapper)(AddressOf AddOperation), o)
        End If
    End Sub
    Private Sub RemoveOperation(o As DispatcherOperation)
        If Thread.CurrentThread Is _uiDispatcher.Thread Then
            _pendingOperations.Remove(New DispatcherOperationWrapper(o))
        Else
            _uiDispatcher.Invoke(New Action(Of DispatcherOperation)(AddressOf RemoveOperation), o)
        End If
    End Sub
#End Region

#Region "Shutdown"
    Public Sub AbortAllPendingOperations()
        ' Works on a snapshot because each successful Abort raises Aborted, which removes its
        ' entry from the live collection; operations that are already running aren't stopped by
        ' Abort.
        Dim l = _pendingOperations.ToArray

        For Each op As DispatcherOperationWrapper In l
            op.Operation.Abort()
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Writes the exception's message to Trace and marks it handled, so one failing job doesn't end
    ''' the worker's message loop.
    ''' </summary>
    Private Sub _jobDispatcher_UnhandledException(sender As Object, e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs) Handles _jobDispatcher.UnhandledException
        Trace.WriteLine(e.Exception.Message)
        e.Handled = True
    End Sub

End Class
