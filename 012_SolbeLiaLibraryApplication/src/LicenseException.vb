' General-purpose exception with the three usual constructors: none, message only, or message with
' inner exception.
Namespace SolbeLia.Library.Application
    Public Class LicenseException
        Inherits Exception

        Public Sub New()
        End Sub

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, innerException As Exception)
            MyBase.New(message, innerException)
        End Sub
    End Class
End Namespace
