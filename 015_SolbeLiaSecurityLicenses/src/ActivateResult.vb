' Plain holder pairing a file key string with an integer status.
Imports SolbeLia.Library

Public Class ActivateResult
  Public Property FileKey As String
  Public Property Status As Integer
End Class
