''' <summary>
''' The outcome of an activation: whether the license is valid, and the message for the user.
''' </summary>
Public Class ValidationResult
    Public Property Valid As Boolean
    Public Property Message As String
End Class
