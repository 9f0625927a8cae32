''' <summary>
''' Raised when a license cannot be defined, loaded, validated, activated or released.
''' </summary>
Public Class LicenseException
    Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub
End Class
