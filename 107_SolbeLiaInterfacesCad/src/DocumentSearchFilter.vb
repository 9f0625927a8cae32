''' <summary>
''' Document kinds to search for, each a separate bit so they can be OR-combined.
''' </summary>
Public Enum DocumentSearchFilter As Integer
    Parts = 1
    Assemblies = 2
    Drawings = 4
End Enum
