''' <summary>
''' Width and Height are plain Doubles with no unit attached. Activate returns a Boolean, so
''' callers should check it.
''' </summary>
Public Interface IDrawingSheet
    ReadOnly Property Name As String
    Function Activate() As Boolean
    ReadOnly Property ReferencedConfiguration As String
    ReadOnly Property SheetSize As DrawingSheetSize
    ReadOnly Property Width As Double
    ReadOnly Property Height As Double

    ''' <summary>
    ''' Indicates if this sheet is empty.
    ''' </summary>
    ''' <remarks>Empty means the sheets has no views, no notes nor anything else.</remarks>
    ReadOnly Property IsEmpty As Boolean
End Interface
