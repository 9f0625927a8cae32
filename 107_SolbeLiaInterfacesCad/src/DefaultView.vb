''' <summary>
''' Standard view orientations. TopLeftIsometric is an alias of Isometric.
''' </summary>
Public Enum DefaultView As Integer
    Front = 0
    Back = 1
    Left = 2
    Right = 3
    Top = 4
    Bottom = 5
    Isometric = 6
    Trimetric = 7
    Dimetric = 8
    TopLeftIsometric = Isometric
End Enum
