' Plain holder that pairs a file key with an integer status code.
Namespace SolbeLia.Library.Application
    Public Class ActivateResult
        Public Sub New()
        End Sub
        Public Property FileKey As String
        Public Property Status As Integer
    End Class
End Namespace
