' Exception for a failed activation that also carries an integer code and the URL involved. Both
' are fixed at construction and exposed read-only.
Imports System


Public Class LicenseActivationFailedException
  Inherits Exception

  Private _url As String
  Public ReadOnly Property Url As String
    Get
      Return _url
    End Get
  End Property
  Private _code As Integer
  Public ReadOnly Property Code As Integer
    Get
      Return _code
    End Get
  End Property

  ''' <summary>
  ''' The code and url are stored exactly as given, without any checking.
  ''' </summary>
  Public Sub New(code As Integer, message As String, url As String)
    MyBase.New(message)
    _code = code
    _url = url
  End Sub

  Public Sub New(code As Integer, message As String, url As String, innerException As Exception)
    MyBase.New(message, innerException)
    _code = code
    _url = url
  End Sub
End Class
