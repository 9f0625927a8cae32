' Adds the exception that made a command fail to the base command data, for CommandFailed event
' handlers, with both set once in the constructor.
Imports System

Public Class CommandFailedEventArgs : Inherits CommandEventArgs
    Private ReadOnly _exception As Exception

    Public Sub New(ByVal command As Command, ByVal ex As Exception)
        MyBase.New(command)
        _exception = ex
    End Sub

    Public ReadOnly Property Exception As Exception
        Get
            Return _exception
        End Get
    End Property
End Class
