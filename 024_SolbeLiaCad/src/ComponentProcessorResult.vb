''' <summary>
''' Result of a component processor; NoErrors shares Succesful's value, zero.
''' </summary>
Public Enum ComponentProcessorResult
    Succesful
    Failed
    NoErrors = Succesful
End Enum
