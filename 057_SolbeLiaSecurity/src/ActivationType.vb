''' <summary>
''' How the ObveVik license is activated: a single license over the internet, or a floating
''' license from a license manager on the network (which can also roam). The license window names
''' the two LimitedLicense and RoamingLicense, the resource container names internet activation
''' OnLine: the same values.
''' </summary>
Public Enum ActivationType
    Unknown = 0
    Internet = 1
    Floating = 2
    LimitedLicense = Internet
    RoamingLicense = Floating
    OnLine = Internet
End Enum
