''' <summary>
''' Represents errors that occur when signing in to a server fails.
''' </summary>
Public Class LoginFailedException
    Inherits SecurityException

    ''' <summary>
    ''' Initializes a new instance of the <see cref="LoginFailedException" /> class.
    ''' </summary>
    ''' <param name="message">The error message that explains the reason for the exception.</param>
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

End Class
