Imports System.Collections.Concurrent
Imports System.Threading

Namespace SolbeLia.Library.Application

    ''' <summary>
    ''' Runs queued jobs until none is left; a job may queue further jobs. A job marked to run on the
    ''' calling thread runs on the thread that called Run (the thread a COM host such as SolidWorks is
    ''' called on); the others run on up to Threads worker threads, or on the calling thread when
    ''' Threads is 0. What a job throws is collected in Exceptions and does not stop the others.
    ''' Once cancellation is requested, queued jobs are dropped.
    ''' </summary>
    Public Class AsyncJobEngine

        Public Class CallbackJob
            Private ReadOnly _callback As Action(Of AsyncJobEngine, CancellationToken)
            Private ReadOnly _runOnCallingThread As Boolean

            Public Sub New(callback As Action(Of AsyncJobEngine, CancellationToken), runOnCallingThread As Boolean)
                _callback = callback
                _runOnCallingThread = runOnCallingThread
            End Sub

            Public ReadOnly Property RunOnCallingThread As Boolean
                Get
                    Return _runOnCallingThread
                End Get
            End Property

            Friend Sub Execute(engine As AsyncJobEngine, token As CancellationToken)
                _callback(engine, token)
            End Sub
        End Class

        Public Property Threads As Integer

        Public ReadOnly Property JobQueue As New ConcurrentQueue(Of CallbackJob)

        Public ReadOnly Property Exceptions As New ConcurrentQueue(Of Exception)

        Public Sub Run(token As CancellationToken)
            Dim running As New List(Of Tasks.Task)
            Using slots As New SemaphoreSlim(Math.Max(Threads, 1))
                Do
                    Dim job As CallbackJob = Nothing
                    If JobQueue.TryDequeue(job) Then
                        If token.IsCancellationRequested Then Continue Do
                        If job.RunOnCallingThread OrElse Threads < 1 Then
                            Execute(job, token)
                        Else
                            slots.Wait()
                            Dim workerJob = job
                            running.Add(Tasks.Task.Run(Sub()
                                                     Try
                                                         Execute(workerJob, token)
                                                     Finally
                                                         slots.Release()
                                                     End Try
                                                 End Sub))
                        End If
                    Else
                        running.RemoveAll(Function(t) t.IsCompleted)
                        If running.Count = 0 AndAlso JobQueue.IsEmpty Then Exit Do
                        Tasks.Task.WaitAny(running.ToArray(), 10)
                    End If
                Loop
            End Using
        End Sub

        Private Sub Execute(job As CallbackJob, token As CancellationToken)
            Try
                job.Execute(Me, token)
            Catch ex As Exception
                Exceptions.Enqueue(ex)
            End Try
        End Sub

    End Class

End Namespace
