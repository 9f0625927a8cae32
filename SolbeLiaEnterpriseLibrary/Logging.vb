Imports System.Diagnostics

''' <summary>
''' Writes log entries to the listeners in <see cref="Trace.Listeners"/> (the application's log
''' listener among them). The category, usually the caller's type name, is passed as the source
''' of the trace event.
''' </summary>
Public Module Logging

    Private Const DefaultCategory As String = "General"

    Private ReadOnly _sync As New Object()

    Public Sub LogVerbose(message As String, Optional category As String = DefaultCategory)
        Write(TraceEventType.Verbose, message, category)
    End Sub

    Public Sub LogInformation(message As String, Optional category As String = DefaultCategory)
        Write(TraceEventType.Information, message, category)
    End Sub

    Public Sub LogError(message As String, Optional category As String = DefaultCategory)
        Write(TraceEventType.Error, message, category)
    End Sub

    Private Sub Write(eventType As TraceEventType, message As String, category As String)
        Dim eventCache As New TraceEventCache()
        SyncLock _sync
            For Each listener As TraceListener In Trace.Listeners
                listener.TraceEvent(eventCache, category, eventType, 0, message)
                If Trace.AutoFlush Then listener.Flush()
            Next
        End SyncLock
    End Sub

End Module
