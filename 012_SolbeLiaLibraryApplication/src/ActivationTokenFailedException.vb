' Exception carrying only a message and, optionally, the inner exception that caused it.
Namespace SolbeLia.Library.Application
Public Class ActivationTokenFailedException
    Inherits Exception
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class

End Namespace
