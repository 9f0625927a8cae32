''' <summary>
''' Bit flags for classifying documents, parts, features and cut-list items. Each member except
''' Unclassified and Undefined is a single bit.
''' </summary>
Public Enum ClassificationBitmask As Integer
    ''' <summary>
    ''' Twenty low bits set (2^20 - 1), which covers every single-bit flag below.
    ''' </summary>
    Unclassified = 1048575
    BodyCutListItem = 65536
    Item = 32768
    Document = 16384
    Model = 8192
    Part = 4096
    RegularPart = 2048
    WeldmentPart = 1024
    SheetMetalPart = 512
    ReferencingPart = 256
    MirroredPart = 128
    ExternallySavedBody = 64
    Assembly = 32
    Drawing = 16
    Feature = 8
    CutListItem = 4
    WeldmentCutListItem = 2
    SheetMetalCutListItem = 1
    Undefined = 0
    Multibody = ReferencingPart
End Enum
