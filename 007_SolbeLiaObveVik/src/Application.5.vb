' Queues actions and runs them one at a time on the thread pool, and sends usage data in the
' background. QueueTask logs its callers and enqueues the action. The _taskCancellationToken field
' acts as a gate: only the caller that sets it from Nothing drains the queue, and clearing it lets
' the next caller drain. SendUsageData reports its outcome only through the log.
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Reactive.Concurrency
Imports SolbeLia.EnterpriseLibrary
Imports SolbeLia.Library.Cad
Imports SolbeLia.Library.Diagnostics
Imports SolbeLia.ObveVik.Cad
Imports SolbeLia.ObveVik.Settings.SettingsTypes
Imports SolbeLia.ObveVik.Profile
Imports SolbeLia.ObveVik.Profile.ProfileTypes
Imports SolbeLia.ObveVik.Windows
Imports SolbeLia.ObveVik.Services

Namespace SolbeLia.ObveVik
    Partial Public Class Application
        Inherits SolbeLia.Library.Application.ApplicationBase


        Public Async Sub QueueTask(task As Action)
            Dim callStack As New System.Text.StringBuilder
            ' Joins the method names of frames 3 down to 0, deepest frame first, separated by
            ' "->".
            For frameIndex As Integer = 3 To 0 Step -1
                callStack.Append(New StackFrame(frameIndex, True).GetMethod().Name)
                If frameIndex > 0 Then
                    callStack.Append("->")
                End If
            Next
            Logging.LogVerbose(callStack.ToString(), Me.GetType().Name)
            Me._nextTasks.Enqueue(task)
            ' The queue is checked again after the gate is released. A task enqueued while a drain
            ' was finishing, whose caller found the gate still held, is then still run.
            Do
            Dim newToken As New CancellationTokenSource
            ' A caller that loses the swap disposes its unused source and returns. Its task is
            ' left for the drain already running.
            If Interlocked.CompareExchange(Me._taskCancellationToken, newToken, Nothing) IsNot Nothing Then
                newToken.Dispose()
                Return
            End If
            Try
                Using taskExecutionTimeMeasure As New TimeMeasure("Executing task queue")
                    Do While Me._nextTasks.Count > 0
                        Dim currentTask As Action = Nothing
                        ' Polls every 10 ms until an item is taken.
                        Do While Not Me._nextTasks.TryDequeue(currentTask)
                            Threading.Thread.Sleep(10)
                        Loop
                        ' After cancellation, the remaining tasks are still dequeued but skipped,
                        ' so the queue empties and the drain ends.
                        If Me._taskCancellationToken.IsCancellationRequested Then
                            Continue Do
                        End If
                        Try
                            Using task_Execution As New TimeMeasure("Running single task")
                                ' Each task is awaited before the next starts, so tasks run one at
                                ' a time in queue order.
                                Await System.Threading.Tasks.Task.Run(currentTask)
                            End Using
                        Catch ex As Exception
                            Logging.LogError("Error occured while running task.", Me.GetType.Name)
                            ' A failing task shows a dialog, but the remaining tasks still run.
                            Me.ShowExceptionDialog(ex, True)
                        End Try

                    Loop
                End Using
            Finally
                Me._taskCancellationToken.Dispose()
                Me._taskCancellationToken = Nothing

            End Try
            Loop While Me._nextTasks.Count > 0

        End Sub

        Protected Overridable Async Sub SendUsageData()
            Try
                Logging.LogVerbose("Sending usage data...", GetType(Application).Name)
                ' A False result is not logged. Exceptions are logged with their message and are
                ' not rethrown.
                Dim r As Boolean = Await UsageProxy.ObveVik6.UsageRecorder.SendUsageToServer()
                If r Then
                    Logging.LogVerbose("Sending usae data succeeded.", GetType(Application).Name)
                End If
            Catch ex As Exception
                Logging.LogError("Failed to send usage data: " & ex.Message, GetType(Application).Name)
            End Try
        End Sub


    End Class
End Namespace
