''' <summary>
''' Color modes for drawings. Values start at 1, so 0 names no member.
''' </summary>
Public Enum DrawingColor As Integer
    Automatic = 1
    Greyscale = 2
    BlackAndWhite = 3
End Enum
