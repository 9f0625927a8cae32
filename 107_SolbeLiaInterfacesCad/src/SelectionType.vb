''' <summary>
''' Available types for selection.
''' </summary>
Public Enum SelectionType
    ''' <summary>
    ''' Each named type is a single bit, so types combine with Or; Whatever is -1, which in two's
    ''' complement has every bit set.
    ''' </summary>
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

    DrawingView = 512

    DrawingSheet = 1024

    Configuration = 2048

    CustomProperty = 4096

    AssemblyDocument = 8192

    Whatever = -1
End Enum
