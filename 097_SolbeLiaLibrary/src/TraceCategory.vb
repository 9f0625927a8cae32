Imports System.Runtime.CompilerServices

''' <summary>
''' Marks a traced block: the trace output written while it is open is indented under its name.
''' Without a name the calling member's name is used.
''' </summary>
Public NotInheritable Class TraceCategory
    Implements IDisposable

    Private ReadOnly _name As String
    Private _disposed As Boolean

    Public Sub New(<CallerMemberName> Optional name As String = "")
        _name = name
        Trace.WriteLine(_name, "Begin")
        Trace.Indent()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _disposed Then Return
        _disposed = True
        Trace.Unindent()
        Trace.WriteLine(_name, "End")
    End Sub

End Class
