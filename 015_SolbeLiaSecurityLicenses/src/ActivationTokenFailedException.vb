' Exception carrying only a message and an optional inner exception; it adds no fields.
Imports System

Public Class ActivationTokenFailedException
  Inherits Exception

  Public Sub New(message As String)
    MyBase.New(message)
  End Sub
  Public Sub New(message As String, innerException As Exception)
    MyBase.New(message, innerException)
  End Sub
End Class
