' Marshals dependency-property reads and writes to this object's dispatcher thread, so a
' worker-thread caller blocks until the UI thread does the work at the configurable Priority.
' DoEvents separately pumps the current thread's dispatcher queue.
Imports System.Windows.Threading
Imports System.Windows

Public Class ThreadSafeDependencyObject
    Inherits DependencyObject



    Public Function GetValue(dp As DependencyProperty) As Object
        If Me.CheckAccess() Then
            Return MyBase.GetValue(dp)
        Else
            ' Re-invokes this same method on the dispatcher thread, where CheckAccess succeeds and
            ' the base read runs; the caller waits for the returned value.
            Return Me.Dispatcher.Invoke(_priority, New Func(Of DependencyProperty, Object)(AddressOf GetValue), dp)

        End If
    End Function

    Public Sub SetValue(dp As DependencyProperty, value As Object)
        If Me.CheckAccess() Then
            MyBase.SetValue(dp, value)
        Else
            Me.Dispatcher.Invoke(_priority, New Action(Of DependencyProperty, Object)(AddressOf SetValue), dp, value)
        End If

    End Sub

    Private _priority As DispatcherPriority = DispatcherPriority.Normal
    Public Property Priority() As DispatcherPriority
        Get
            Return _priority
        End Get
        Set(value As DispatcherPriority)
            _priority = value
        End Set
    End Property
    Public Shared Sub DoEvents()
        Dim f As New DispatcherFrame()
        ' Queued at Background, so PushFrame processes every pending higher-priority item before
        ' ExitFrame ends the nested loop.
        Dim op As DispatcherOperation = Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background, _exitFrameCallback, f)
        Dispatcher.PushFrame(f)
        ' If the frame ended some other way, the callback is removed so it does not stay queued.
        If op.Status <> DispatcherOperationStatus.Completed Then
            op.Abort()
        End If
    End Sub
    Private Shared _exitFrameCallback As New DispatcherOperationCallback(AddressOf ExitFrame)

    Private Shared Function ExitFrame(state As Object) As Object
        Dim f As DispatcherFrame = DirectCast(state, DispatcherFrame)
        f.[Continue] = False
        Return Nothing
    End Function

End Class
