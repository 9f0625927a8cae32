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

    Whatever = -1

End Enum
