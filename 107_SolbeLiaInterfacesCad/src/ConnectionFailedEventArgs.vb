' Passes the exception behind a connection failure to ConnectionFailed event handlers.
Imports System

Public Class ConnectionFailedEventArgs : Inherits EventArgs
    Private ReadOnly _exception As Exception

    Public Sub New(ByVal ex As Exception)
        _exception = ex
    End Sub

    Public ReadOnly Property Exception As Exception
        Get
            Return _exception
        End Get
    End Property
End Class
