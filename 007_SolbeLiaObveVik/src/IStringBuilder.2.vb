' Disposable text sink that accepts plain appends and line appends.
Imports System

Namespace SolbeLia.ObveVik
    Public Interface IStringBuilder
        Inherits IDisposable

        Sub Append(value As String)
        Sub AppendLine(value As String)

    End Interface

End Namespace
