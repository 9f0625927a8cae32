''' <summary>
''' Handle kinds Set, Get and Reference; Set and Get are bracketed because they are keywords.
''' </summary>
Public Enum ObjectHandleType
    [Set] = 0
    [Get] = 1
    Reference = 2
End Enum
