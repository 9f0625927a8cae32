' General license exception whose three constructors each forward unchanged to Exception.
Imports System

Public Class LicenseException
  Inherits Exception

  Public Sub New()
    MyBase.New()
  End Sub
  Public Sub New(message As String)
    MyBase.New(message)
  End Sub
  Public Sub New(message As String, innerException As Exception)
    MyBase.New(message, innerException)
  End Sub
End Class
