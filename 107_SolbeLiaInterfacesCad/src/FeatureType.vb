''' <summary>
''' Kinds of entries in a document's feature tree, ranging from document data such as custom
''' properties to folders, sheets, views and bodies.
''' </summary>
Public Enum FeatureType As Integer
    Unknown = 0
    Variables = 1
    Attributes = 2
    CustomProperties = 3
    SummaryInfo = 4
    MassProperties = 5
    Settings = 6
    Sketch = 7
    BodyFeature = 8
    CutListItems = 9
    CutListItem = 10
    ReferenceGeometry = 11
    Component = 12
    Mate = 13
    Annotation = 14
    Sheet = 15
    View = 16
    Material = 17
    ImportedPart = 18
    MirroredPart = 19
    ExternallySavedBody = 20
    SOLID_BODIES_FOLDER = 21
    SHEET_METAL_FOLDER = 22
    SURFACE_BODIES_FOLDER = 23
    MATES_FOLDER = 24
    J3D_FEATURES_FOLDER = 25
    ASSEMBLY_FOLDER = 26
    CUT_LIST_FOLDER = 27
    ''' <summary>
    ''' DrawingSheet, DrawingView and CutList reuse the values of Sheet, View and CutListItems, so
    ''' they compare equal to them.
    ''' </summary>
    DrawingSheet = Sheet
    DrawingView = View
    CutList = CutListItems
    ''' <summary>
    ''' Solid and Surface continue the numbering after the folder members, at 28 and 29.
    ''' </summary>
    Solid = 28
    Surface = 29
End Enum
