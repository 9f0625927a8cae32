Imports System.Collections.Concurrent
Imports System.Threading

''' <summary>
''' Runs the continuations posted to it on the test's own thread, as a UI thread would, while the
''' test waits in Pump.
''' </summary>
Public NotInheritable Class SingleThreadContext
    Inherits SynchronizationContext

    Private ReadOnly _queue As New BlockingCollection(Of Tuple(Of SendOrPostCallback, Object))

    Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
        _queue.Add(Tuple.Create(d, state))
    End Sub

    ''' <summary>
    ''' Runs posted work until done returns True or the time is up.
    ''' </summary>
    Public Sub Pump(done As Func(Of Boolean), timeout As TimeSpan)
        Dim deadline = DateTime.Now + timeout
        While Not done() AndAlso DateTime.Now < deadline
            Dim work As Tuple(Of SendOrPostCallback, Object) = Nothing
            If _queue.TryTake(work, 20) Then work.Item1.Invoke(work.Item2)
        End While
    End Sub

End Class
