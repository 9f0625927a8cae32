''' <summary>
''' Exception type whose only state is the message passed to Exception.
''' </summary>
Public Class NoLicenseException
    Inherits System.Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class
