''' <summary>
''' Three modes for combining conditions; And, Or and Not alias All, Any and None by sharing their
''' values.
''' </summary>
Public Enum ConditionListMode
    All
    Any
    None
    [And] = All
    [Or] = Any
    [Not] = None
End Enum
