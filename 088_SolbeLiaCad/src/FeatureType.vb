''' <summary>
''' Feature categories, each with an explicit value from 0 to 9.
''' </summary>
Public Enum FeatureType
    Body = 0
    GeometricEntity = 1
    BodyFeature = 2
    ReferenceGeometry = 3
    CustomProperties = 4
    Component = 5
    Folder = 6
    Mate = 7
    DrawingView = 8
    Material = 9

End Enum
