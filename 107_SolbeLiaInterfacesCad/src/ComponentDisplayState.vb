''' <summary>
''' Display states of a component. Maintain is an alias of Promote.
''' </summary>
Public Enum ComponentDisplayState As Integer
    Show = 0
    Hide = 1
    Promote = 2
    Maintain = Promote
    None = -1
End Enum
