''' <summary>
''' Unknown is zero, which is the value of an unset field.
''' </summary>
Public Enum DocumentContextType As Integer
    Unknown = 0
    DocumentContextService = 1
    FileSystem = 2
    CadSession = 3
    Pdm = 4
End Enum
