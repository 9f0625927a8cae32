Namespace SolbeLia.Library.Application

    ''' <summary>
    ''' An error whose message is written for the user; the application shows it without
    ''' recording it as a fault.
    ''' </summary>
    Public Class UserFriendlyException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

    End Class

End Namespace
