''' <summary>
''' Names the modes for arranging dimensions. The numeric values are not in declaration order.
''' </summary>
Public Enum AlignDimensionType As Integer
    AutoArrange = 0
    BottomAlignText = 5
    Colinear = 2
    LeftAlignText = 6
    RightAligntext = 7
    SpaceEvenly = 1
    Stagger = 3
    TopAlignText = 4
End Enum
