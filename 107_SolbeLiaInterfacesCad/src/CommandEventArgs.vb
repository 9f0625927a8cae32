' Gives lifecycle event handlers the Command they concern, fixed at construction.
Imports System

Public Class CommandEventArgs : Inherits EventArgs
    Private ReadOnly _info As Command

    Public Sub New(ByVal info As Command)
        _info = info
    End Sub

    Public ReadOnly Property Info As Command
        Get
            Return _info
        End Get
    End Property
End Class
