''' <summary>
''' Four directions used by ranges to step to neighbouring or empty cells.
''' </summary>
Public Enum Direction
    Up
    Down
    Left
    Right
End Enum
