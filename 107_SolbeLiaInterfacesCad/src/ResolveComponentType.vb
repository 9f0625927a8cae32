''' <summary>
''' How components are resolved: none, all, or parts only; None is 0.
''' </summary>
Public Enum ResolveComponentType
    None = 0
    All = 1
    PartsOnly = 2
End Enum
