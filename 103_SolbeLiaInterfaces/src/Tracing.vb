' Provides one shared trace source named "Cad" that starts with all levels switched off.
Imports System.Diagnostics

Module Tracing
    Friend Source As New TraceSource("Cad", SourceLevels.Off)
End Module
