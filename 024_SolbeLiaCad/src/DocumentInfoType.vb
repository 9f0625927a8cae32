''' <summary>
''' Kind of document an info entry describes, from Model at zero to VirtualDocument at three.
''' </summary>
Public Enum DocumentInfoType
    Model
    Drawing
    CutListItem
    VirtualDocument
End Enum
