Imports SolbeLia.Interfaces.Application

Imports SolbeLia.Library.Controls

Namespace SolbeLia.Library.Application

    Partial Public MustInherit Class ApplicationBase
        Inherits ObservableBase(Of IFeed)
        Implements IApplication

        ''' <summary>
        ''' Dequeues the pending tasks one by one while the queue holds any.
        ''' </summary>
        Protected Iterator Function DequeueTasks() As IEnumerable(Of Task)

            ' Count is checked again before each item, so tasks queued during iteration are also
            ' yielded. Nothing is dequeued until the caller enumerates.
            While _taskQueue.Queue.Count > 0

                Dim nextTask As Task = Nothing

                ' When the dequeue fails, nothing is yielded and the count is checked again.
                If _taskQueue.Queue.TryDequeue(nextTask) Then
                    Yield nextTask
                End If

            End While

        End Function

    End Class

End Namespace
