''' <summary>
''' Values are distinct bits that combine bitwise; Whatever (-1) has every bit set.
''' </summary>
Public Enum SelectionType

    Unknown = 0

    Document = 1

    Component = 2

    Part = 4

    Assembly = 8

    Drawing = 16

    Feature = 32

    CutListItem = 64

    Parameter = 128

    GeometricEntity = 256

    Configuration = 2048

    ''' <summary>
    ''' Kinds of the older document model. CutLists is CutListItem; the Include bits are options a
    ''' selection carries besides its kind.
    ''' </summary>
    CutLists = CutListItem

    Weldment = 16384

    FlatPattern = 32768

    RootDocumentIndependent = 65536

    RootDocumentDependent = 131072

    ComponentDocument = 262144

    InitialState = 524288

    IncludeChildFeatures = 1048576

    IncludeComponents = 2097152

    IncludeNotes = 4194304

    IncludeSubFeatures = 8388608

    IncludeSubNotes = 16777216

    Whatever = -1

End Enum
