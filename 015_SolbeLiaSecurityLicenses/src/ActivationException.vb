''' <summary>
''' Exception for activation failures. The four-argument constructor also keeps the request body
''' sent and the server's reply, so callers can inspect them. The other constructors leave both
''' properties Nothing.
''' </summary>
Public Class ActivationException : Inherits Exception
    ''' <summary>
    ''' The html post request
    ''' </summary>
    Public ReadOnly Property PostData As String

    ''' <summary>
    ''' The activation server response
    ''' </summary>
    Public ReadOnly Property ReturnContent As String

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception, ByVal postData As String, returnContent As String)
        MyBase.New(message, innerException)
        ' Sets the backing fields of the read-only auto-properties, which is the only way to give
        ' them values.
        Me._postData = postData
        Me._returnContent = returnContent
    End Sub


End Class
