''' <summary>
''' List modes Clear, Append and FullData, numbered 0 to 2.
''' </summary>
Public Enum ListMode
    Clear = 0
    Append = 1
    FullData = 2
End Enum
