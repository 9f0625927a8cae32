' Reports usage data to a server in the background and logs the outcome, and drains the shared
' task queue as a lazily enumerated sequence.
Imports System.Reactive.Linq
Imports SolbeLia.Library.Application
Imports SolbeLia.ObveVik.Api
Imports SolbeLia.EnterpriseLibrary

Namespace SolbeLia.ObveVik

    Partial Public Class Application
        Inherits SolbeLia.Library.Application.ApplicationBase

        Public _taskQueue As TaskQueue

        ''' <summary>
        ''' Async Sub, so callers cannot await it; any exception is caught and logged here instead
        ''' of escaping.
        ''' </summary>
        Private Async Sub SendUsageData()
            Try
                logVerbose("Sending usage data...")
                Dim success = Await UsageProxy.ObveVik6.UsageRecorder.SendUsageToServer()
                If (success) Then
                    logVerbose("Sending usae data succeeded.")
                End If
            Catch ex As Exception
                logError($"Failed to send usage data: {ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Nothing is dequeued until the sequence is enumerated.
        ''' </summary>
        Private Iterator Function DequeueTasks() As IEnumerable(Of Task)
            While _taskQueue.Queue.Count > 0
                Dim queuedTask As Task = Nothing
                ' If TryDequeue fails, nothing is yielded and the loop rechecks Count.
                If _taskQueue.Queue.TryDequeue(queuedTask) Then
                    Yield queuedTask
                End If
            End While
        End Function

    End Class


End Namespace
