''' <summary>
''' Parameters of a prompt dialog.
''' </summary>
Public Interface IPromptParameters
    Property Title As String
    Property Message As String
    Property Details As String
    Property TopMost As Boolean
End Interface
