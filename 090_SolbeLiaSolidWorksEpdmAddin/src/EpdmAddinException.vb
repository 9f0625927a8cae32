''' <summary>
''' Exception subclass forwarding a message, and optionally an inner exception, to Exception.
''' </summary>
Public Class EpdmAddinException
    Inherits Exception
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class
