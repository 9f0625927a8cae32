' Provides one shared TraceSource named after the executing assembly's full name. It is created on
' the first read of Source and reused afterwards, so configuration under that name governs its
' switch and listeners.
Imports System.Diagnostics

Public Class Tracing
#Region "Trace Source Setup"

    Private Shared _traceSource As TraceSource

    Public Shared ReadOnly Property Source() As TraceSource
        Get
            If _traceSource Is Nothing Then
                Dim sourceName = System.Reflection.Assembly.GetExecutingAssembly.FullName

                _traceSource = New TraceSource(sourceName)
            End If

            Return _traceSource
        End Get
    End Property

#End Region


End Class
