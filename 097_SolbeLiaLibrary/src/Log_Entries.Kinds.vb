Imports System.Collections.ObjectModel

Namespace Global.SolbeLia.Library

    Partial Public Class LogEntry

        ''' <summary>
        ''' The severity the entry was traced with; LogTraceListener sets it when it records the entry.
        ''' </summary>
        Public Property EventType As TraceEventType = TraceEventType.Information

        ''' <summary>
        ''' The trace source or category the entry was written under, or Nothing.
        ''' </summary>
        Public Property Category As String

        ''' <summary>
        ''' True when the message holds the text, ignoring case.
        ''' </summary>
        Public Overridable Function IsText(text As String) As Boolean
            If String.IsNullOrEmpty(text) Then Return True
            Return Message IsNot Nothing AndAlso Message.IndexOf(text, StringComparison.CurrentCultureIgnoreCase) >= 0
        End Function

        Public Overrides Function ToString() As String
            Return String.Format("{0} {1}", CultureTimeStamp, Message)
        End Function

    End Class

    Public Class InfoLogEntry
        Inherits LogEntry

        Public Sub New(message As String)
            MyBase.New(message)
            EventType = TraceEventType.Information
        End Sub

    End Class

    Public Class WarningLogEntry
        Inherits LogEntry

        Public Sub New(message As String)
            MyBase.New(message)
            EventType = TraceEventType.Warning
        End Sub

    End Class

    Public Class ErrorLogEntry
        Inherits LogEntry

        Public Sub New(message As String)
            MyBase.New(message)
            EventType = TraceEventType.Error
        End Sub

    End Class

    Public Class CriticalLogEntry
        Inherits LogEntry

        Public Sub New(message As String)
            MyBase.New(message)
            EventType = TraceEventType.Critical
        End Sub

    End Class

    ''' <summary>
    ''' A line written under a category, as Trace.WriteLine(message, category) does.
    ''' </summary>
    Public Class CategoryEntry
        Inherits LogEntry

        Public Sub New(category As String, message As String)
            MyBase.New(message)
            Me.Category = category
        End Sub

    End Class

    ''' <summary>
    ''' Keeps what is traced to it as log entries, for the diagnostics view and the service log.
    ''' Trace and Log sources add it to their listeners.
    ''' </summary>
    Public Class LogTraceListener
        Inherits TraceListener

        Private ReadOnly _entries As New ObservableCollection(Of LogEntry)
        Private ReadOnly _lock As New Object

        Public ReadOnly Property Entries As ObservableCollection(Of LogEntry)
            Get
                Return _entries
            End Get
        End Property

        Public ReadOnly Property Categories As IEnumerable(Of String)
            Get
                SyncLock _lock
                    Return (From e In _entries Where Not String.IsNullOrEmpty(e.Category) Select e.Category Distinct).ToArray()
                End SyncLock
            End Get
        End Property

        Protected Overridable Sub AddEntry(entry As LogEntry)
            SyncLock _lock
                _entries.Add(entry)
            End SyncLock
        End Sub

        Private Shared Function CreateEntry(eventType As TraceEventType, message As String) As LogEntry
            Select Case eventType
                Case TraceEventType.Critical
                    Return New CriticalLogEntry(message)
                Case TraceEventType.Error
                    Return New ErrorLogEntry(message)
                Case TraceEventType.Warning
                    Return New WarningLogEntry(message)
                Case TraceEventType.Information
                    Return New InfoLogEntry(message)
                Case Else
                    Return New LogEntry(message) With {.EventType = eventType}
            End Select
        End Function

        Public Overrides Sub Write(message As String)
            AddEntry(New LogEntry(message) With {.Indent = IndentLevel})
        End Sub

        Public Overrides Sub WriteLine(message As String)
            AddEntry(New LogEntry(message) With {.Indent = IndentLevel})
        End Sub

        Public Overrides Sub WriteLine(message As String, category As String)
            AddEntry(New CategoryEntry(category, message) With {.Indent = IndentLevel})
        End Sub

        Public Overrides Sub TraceEvent(eventCache As TraceEventCache, source As String, eventType As TraceEventType, id As Integer, message As String)
            Dim entry = CreateEntry(eventType, message)
            entry.Category = source
            entry.Indent = IndentLevel
            AddEntry(entry)
        End Sub

        Public Overrides Sub TraceEvent(eventCache As TraceEventCache, source As String, eventType As TraceEventType, id As Integer, format As String, ParamArray args() As Object)
            TraceEvent(eventCache, source, eventType, id, If(args Is Nothing OrElse args.Length = 0, format, String.Format(format, args)))
        End Sub

        Public Overrides Sub TraceData(eventCache As TraceEventCache, source As String, eventType As TraceEventType, id As Integer, data As Object)
            Dim entry = TryCast(data, LogEntry)
            If entry Is Nothing Then
                TraceEvent(eventCache, source, eventType, id, If(data Is Nothing, String.Empty, data.ToString()))
                Return
            End If
            entry.EventType = eventType
            entry.Category = source
            AddEntry(entry)
        End Sub

        Public Overrides Sub TraceData(eventCache As TraceEventCache, source As String, eventType As TraceEventType, id As Integer, ParamArray data() As Object)
            If data Is Nothing Then Return
            For Each item In data
                TraceData(eventCache, source, eventType, id, item)
            Next
        End Sub

        ''' <summary>
        ''' Empties the collected entries.
        ''' </summary>
        Public Overrides Sub Flush()
            SyncLock _lock
                _entries.Clear()
            End SyncLock
        End Sub

    End Class

End Namespace
