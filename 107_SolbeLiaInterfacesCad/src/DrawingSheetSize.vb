''' <summary>
''' Standard drawing sheet sizes, plus UserDefined for any other size.
''' </summary>
Public Enum DrawingSheetSize As Integer
    A = 0
    AVertical = 1
    B = 2
    C = 3
    D = 4
    E = 5
    A4 = 6
    A4Vertical = 7
    A3 = 8
    A2 = 9
    A1 = 10
    A0 = 11
    UserDefined = 12
End Enum
