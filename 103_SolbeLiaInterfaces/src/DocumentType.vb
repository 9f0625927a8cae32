''' <summary>
''' Enum to provide document types
''' </summary>
Public Enum DocumentType As Integer
    ''' <summary>
    ''' Unknown is zero, so an unset DocumentType value reads as Unknown.
    ''' </summary>
    Unknown = 0
    Part = 1
    ''' <summary>
    ''' Drawing and Assembly have the values of SolbeLia.Interfaces.Cad.DocumentType, the type a
    ''' document reports.
    ''' </summary>
    Drawing = 3
    Assembly = 2
    Weldment = 4
    TopComponent = 5
    UNRESOLVED = 6
End Enum
