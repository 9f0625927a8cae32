' Exception that carries the Command that failed, optionally wrapping an inner cause; its
' constructors are Friend, so only this assembly can create it.
Imports SolbeLia.Interfaces.Cad

Public Class CommandFailedException
    Inherits Exception

    Public ReadOnly Property Command As Command

    Friend Sub New(ByVal message As String, inner As Exception, command As Command)
        MyBase.New(message, inner)
        Me.Command = command
    End Sub

    Friend Sub New(ByVal message As String, command As Command)
        MyBase.New(message)
        Me.Command = command
    End Sub

End Class
