''' <summary>
''' BehaviorNotSupported is -1, so the default value 0 means Unspecified, not unsupported.
''' </summary>
Public Enum ConfigurationBehavior
    BehaviorNotSupported = -1
    Unspecified = 0
    Model = 1
    ConfigurationSpecific = 2
End Enum
