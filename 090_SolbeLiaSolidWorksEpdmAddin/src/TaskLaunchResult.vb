''' <summary>
''' Callback result that also carries task variables, starting as an empty dictionary.
''' </summary>
Public Class TaskLaunchResult
    Inherits CallbackResult

    Public Property TaskVariables As Dictionary(Of String, String)
    Sub New()
        TaskVariables = New Dictionary(Of String, String)
    End Sub

End Class
