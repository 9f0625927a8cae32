''' <summary>
''' The licensing system behind an activation provider.
''' </summary>
Public Enum ActivationProviderType
    Unknown = 0
    QLM = 1
    RLM = 2
End Enum
