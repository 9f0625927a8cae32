''' <summary>
''' Raised by the licence file presenters when a key cannot be activated, copied into place or
''' released.
''' </summary>
Public Class LicensePresenterException
	Inherits Exception

	Public Sub New(message As String)
		MyBase.New(message)
	End Sub

	Public Sub New(message As String, innerException As Exception)
		MyBase.New(message, innerException)
	End Sub
End Class
