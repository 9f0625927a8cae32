''' <summary>
''' Table annotation kinds: generic, bill of materials and cut list, plus an All member.
''' </summary>
Public Enum TableAnnotationType
    Generic
    Bom
    CutList
    All
End Enum
