''' <summary>
''' Kinds of CAD document. DrawingSheet is an alias of Drawing.
''' </summary>
Public Enum DocumentType As Integer
    Unknown = 0
    Part = 1
    Assembly = 2
    Drawing = 3
    DrawingSheet = Drawing
End Enum
