''' <summary>
''' DXF format releases, numbered in ascending order from R12.
''' </summary>
Public Enum DxfVersion As Integer
    R12 = 0
    R13 = 1
    R14 = 2
    R2000 = 3
    R2004 = 4
    R2007 = 5
    R2010 = 6
    R2013 = 7
    R2018 = 8
End Enum
