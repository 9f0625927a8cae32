''' <summary>
''' An option that only shows its Prompt text.
''' </summary>
Public Interface ILabelOption
    Inherits IPromptOption
End Interface
