''' <summary>
''' Prompt option that adds a settable Value of generic type T.
''' </summary>
Public Interface IValueOption(Of T)
    Inherits IPromptOption
    Property Value As T
End Interface
