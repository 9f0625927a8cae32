''' <summary>
''' Option with a settable prompt text and key; value options build on it.
''' </summary>
Public Interface IPromptOption
    Property Prompt As String
    Property Key As String
End Interface
