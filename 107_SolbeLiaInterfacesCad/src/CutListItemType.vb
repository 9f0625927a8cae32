''' <summary>
''' Kinds of cut-list item, with None as zero for no kind.
''' </summary>
Public Enum CutListItemType As Integer
    None = 0
    SolidBodyCutListItem = 1
    SheetMetalCutListItem = 2
    WeldmentCutListItem = 3
End Enum
