' Timeout subtype of CommandFailedException, so handlers that catch the base type also catch
' timeouts.
Imports SolbeLia.Interfaces.Cad

Public Class CommandTimeoutException
    Inherits CommandFailedException

    Friend Sub New(ByVal message As String, command As Command)
        MyBase.New(message, command)
    End Sub

End Class
