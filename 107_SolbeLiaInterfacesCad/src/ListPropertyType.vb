''' <summary>
''' Tells whether a list property is read (0) or written (1).
''' </summary>
Public Enum ListPropertyType
    Read = 0
    Write = 1
End Enum
