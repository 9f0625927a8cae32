''' <summary>
''' Exception for activation failures that carries a message and, optionally, the exception that
''' caused it.
''' </summary>
Public Class ActivationException : Inherits Exception
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class
