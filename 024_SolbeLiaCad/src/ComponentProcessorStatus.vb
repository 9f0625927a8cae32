''' <summary>
''' Stages of a component processor; None shares Idle's value, zero, and Failed is five.
''' </summary>
Public Enum ComponentProcessorStatus
    Idle
    Started
    PreProcessing
    PostProcessing
    Finished
    Failed
    None = Idle
End Enum
