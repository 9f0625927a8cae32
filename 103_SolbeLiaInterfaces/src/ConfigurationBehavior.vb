''' <summary>
''' BehaviorNotSupported is -1, so the default value 0 means Unspecified, not unsupported.
''' </summary>
Public Enum ConfigurationBehavior
    BehaviorNotSupported = -1
    Unspecified = 0
    Model = 1
    ConfigurationSpecific = 2
    ''' <summary>
    ''' Names the older document model gives the same values: Linked and CONFIGURATIONINDEPENDS mean
    ''' one value for the model; Independent, CONFIGURATIONSPECIFIED and SpecificConfiguration one
    ''' value for each configuration.
    ''' </summary>
    NULL = Unspecified
    None = Unspecified
    Linked = Model
    CONFIGURATIONINDEPENDS = Model
    Independent = ConfigurationSpecific
    CONFIGURATIONSPECIFIED = ConfigurationSpecific
    SpecificConfiguration = ConfigurationSpecific
End Enum
