''' <summary>
''' Parameter kinds numbered 0 to 6, with Unknown as the default zero.
''' </summary>
Public Enum ParameterType
    Unknown = 0
    Dimension = 1
    InstanceCount = 2
    SuppresionState = 3
    CustomProperty = 4
    ReferencedConfigurationName = 5
    ReferencedModelName = 6

End Enum
