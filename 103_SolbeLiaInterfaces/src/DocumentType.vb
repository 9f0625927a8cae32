''' <summary>
''' Enum to provide document types
''' </summary>
Public Enum DocumentType As Integer
    ''' <summary>
    ''' Unknown is zero, so an unset DocumentType value reads as Unknown.
    ''' </summary>
    Unknown = 0
    Part
    Drawing
    Assembly
End Enum
