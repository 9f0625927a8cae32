''' <summary>
''' Exception with only a message and an optional inner exception, adding no members of its own.
''' </summary>
Public Class PingException
    Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class
