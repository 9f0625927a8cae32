''' <summary>
''' Sources through which a document can be reached. Base maps to FileSystem, and every other alias
''' maps to CadSession.
''' </summary>
Public Enum DocumentContextType As Integer
    Unknown = 0
    DocumentContextService = 1
    FileSystem = 2
    CadSession = 3
    Pdm = 4
    ThreeDEXPERIENCE = 5
    ReferencedDocument = 6
    Base = FileSystem
    Cad = CadSession
    Solidworks = CadSession
    CURRENT = CadSession
    ActiveDocument = CadSession
    Any = CadSession
    Part = CadSession
End Enum
