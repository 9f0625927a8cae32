' Static logging front end over one shared TraceSource. Init must run before anything is written:
' until then every Trace call returns without output, and later Init calls keep the first source.
' Indent and Unindent move one nesting level shared by all callers, and TraceData stamps that
' level onto each entry. Flush flushes the source and resets the level to zero. The typed helpers
' each wrap their input in a LogEntry subclass and send it at Information level, or at Error level
' for exceptions.
Imports System.Diagnostics
Imports System.Runtime.CompilerServices
Imports System.Reflection

Namespace Global.SolbeLia.Library

    Public Class Log

#Region "Private Fields"

        Private Shared _ts As TraceSource

        ''' <summary>
        ''' When True, each Indent or Unindent call logs the new level and the name of the calling
        ''' member.
        ''' </summary>
        Public Shared DebugIndent As Boolean

#End Region

#Region "Private Variables"

        Private Shared _indent As Integer

#End Region

#Region "Public Methods"

        Public Shared Sub Init(ts As TraceSource)

            If _ts IsNot Nothing Then
                ' Goes to the source already set, so the second source is dropped.
                TraceInformation("Log has already been initialized.")
                Return
            End If

            _ts = ts

            _indent = 0

        End Sub

        Public Shared Sub Indent(<CallerMemberName> Optional callerName As String = "")

            _indent += 1

            If DebugIndent Then TraceInformation("Indent set '{0}' by '{1}'", _indent, callerName)

        End Sub

        Public Shared Sub Unindent(<CallerMemberName> Optional callerName As String = "")

            ' Stays at zero, so unmatched Unindent calls never make the level negative.
            If _indent > 0 Then _indent -= 1

            If DebugIndent Then TraceInformation("Indent set '{0}' by '{1}'", _indent, callerName)

        End Sub

        Public Shared Sub Flush()

            If _ts IsNot Nothing Then _ts.Flush()

            _indent = 0

        End Sub

        Public Shared Sub TraceMethod(mi As MethodBase)

            ' For example, Init on this class gives "SolbeLia.Library.Application.Log::Init".
            Dim e As New HeaderEntry(String.Format("{0}::{1}", mi.DeclaringType.FullName, mi.Name))

            TraceData(TraceEventType.Information, e)

        End Sub

        Public Shared Sub TraceException(ex As Exception)

            Dim e As New ExceptionEntry(ex)

            TraceData(TraceEventType.Error, e)

        End Sub

        Public Shared Sub TraceHeader(message As String)
            Dim e As New HeaderEntry(message)

            TraceData(TraceEventType.Information, e)
        End Sub

        Public Shared Sub TraceObject(o As Object)

            Dim e As New ObjectMemberEntry(o)

            TraceData(TraceEventType.Information, e)

        End Sub

        Public Shared Sub TraceInformation(message As String)

            Dim e As New LogEntry(message)

            TraceData(TraceEventType.Information, e)

        End Sub

        Public Shared Sub TraceInformation(message As String, arg0 As Object)

            ' Message is a format string: '{0}' with arg0 = 3 gives '3', and braces without a
            ' matching argument throw FormatException.
            Dim e As New LogEntry(String.Format(message, arg0))

            TraceData(TraceEventType.Information, e)

        End Sub

        Public Shared Sub TraceInformation(message As String, arg0 As Object, arg1 As Object)

            Dim e As New LogEntry(String.Format(message, arg0, arg1))

            TraceData(TraceEventType.Information, e)

        End Sub

        Public Shared Sub TraceInformation(message As String, arg0 As Object, arg1 As Object, arg2 As Object)

            Dim e As New LogEntry(String.Format(message, arg0, arg1, arg2))

            TraceData(TraceEventType.Information, e)

        End Sub

        Public Shared Sub TraceData(eventType As TraceEventType, data As LogEntry)

            If _ts Is Nothing Then Return

            ' Overwrites any level the caller set on the entry.
            data.Indent = _indent

            ' The event id is 0 for every entry.
            _ts.TraceData(eventType, 0, data)

        End Sub

        Public Shared Sub TraceData(eventType As TraceEventType, data() As LogEntry)

            If _ts Is Nothing Then Return

            For Each item As LogEntry In data
                item.Indent = _indent
            Next

            _ts.TraceData(eventType, 0, data)

        End Sub

#End Region

    End Class
End Namespace
