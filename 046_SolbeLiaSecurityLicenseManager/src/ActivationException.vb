''' <summary>
''' ActivationException thrown by the ActivationWindowView.
''' </summary>
Public Class ActivationException
    Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    ''' <summary>
    ''' Keeps the underlying failure as InnerException so the original cause stays available.
    ''' </summary>
    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class
