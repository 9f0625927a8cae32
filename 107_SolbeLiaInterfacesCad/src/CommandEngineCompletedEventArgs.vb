' Gives Completed event handlers the engine run's overall result, a success flag and a message,
' both fixed when the object is constructed.
Imports System

Public Class CommandEngineCompletedEventArgs : Inherits EventArgs
    Private ReadOnly _message As String
    Private ReadOnly _success As Boolean

    Public Sub New(ByVal success As Boolean, ByVal message As String)
        _success = success
        _message = message
    End Sub

    Public ReadOnly Property Message As String
        Get
            Return _message
        End Get
    End Property

    Public ReadOnly Property Success As Boolean
        Get
            Return _success
        End Get
    End Property
End Class
