''' <summary>
''' Enumeration of feature types
''' </summary>
Public Enum FeatureType As Integer
    ''' <summary>
    ''' Unknown is zero, so an unset FeatureType value reads as Unknown.
    ''' </summary>
    Unknown = 0
    Attribute
    CustomProperties
    SummaryInfo
    Sketch
    BodyFeature
    CutListItem
    ReferenceGeometry
    Component
    Mate
    Annotation
    Sheet
    View
    Material
    ''' <summary>
    ''' Kinds the older document model tests as bits (And, HasFlag), so each has a bit of its own
    ''' above the values before.
    ''' </summary>
    FlatPattern = 256
    TopLevelWeldmentGroup = 512
    Group = 1024
    ObveVik = 2048
    OptionBox = 4096
    MaterialData = 8192
    MaterialProperties = 16384
    FileEquationsState = 32768
    DefaultSummaryInfoData = 65536
End Enum
