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
End Enum
