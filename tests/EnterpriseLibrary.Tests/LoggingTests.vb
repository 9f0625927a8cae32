Imports System.Diagnostics
Imports SolbeLia.EnterpriseLibrary
Imports SolbeLia.EnterpriseLibrary.ExceptionHandling
Imports Xunit

Public Class LoggingTests
    Private Class RecordingListener
        Inherits TraceListener

        Public ReadOnly Entries As New List(Of Tuple(Of String, TraceEventType, String))

        Public Overrides Sub TraceEvent(eventCache As TraceEventCache, source As String, eventType As TraceEventType, id As Integer, message As String)
            Entries.Add(Tuple.Create(source, eventType, message))
        End Sub

        Public Overrides Sub Write(message As String)
        End Sub

        Public Overrides Sub WriteLine(message As String)
        End Sub
    End Class

    Private Function Record(action As Action) As List(Of Tuple(Of String, TraceEventType, String))
        Dim listener As New RecordingListener()
        Trace.Listeners.Add(listener)
        Try
            action()
        Finally
            Trace.Listeners.Remove(listener)
        End Try
        Return listener.Entries
    End Function

    <Fact>
    Public Sub LogVerboseReachesTheTraceListenersUnderItsCategory()
        Dim entries = Record(Sub() Logging.LogVerbose("Filling collection...", "ThreadedObservableCollection"))

        Assert.Equal({Tuple.Create("ThreadedObservableCollection", TraceEventType.Verbose, "Filling collection...")}, entries)
    End Sub

    <Fact>
    Public Sub LogOnlyPolicyLogsWithoutRethrowAndDefaultPolicyRethrows()
        Dim rethrowLogOnly As Boolean
        Dim rethrowDefault As Boolean
        Dim entries = Record(Sub()
                                 rethrowLogOnly = ExceptionManager.HandleException(New InvalidOperationException("a"), "LogOnly")
                                 rethrowDefault = ExceptionManager.HandleException(New InvalidOperationException("b"))
                             End Sub)

        Assert.False(rethrowLogOnly)
        Assert.True(rethrowDefault)
        Assert.Equal(2, entries.Count)
        Assert.All(entries, Sub(e) Assert.Equal(TraceEventType.Error, e.Item2))
        Assert.Contains("a", entries(0).Item3)
    End Sub
End Class
