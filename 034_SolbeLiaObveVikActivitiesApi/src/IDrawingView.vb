''' <summary>
''' A named drawing view, with the document and configuration names it references.
''' </summary>
Public Interface IDrawingView
    ReadOnly Property ReferencedDocumentName As String
    ReadOnly Property ReferencedConfigurationName As String
    ReadOnly Property Name As String
End Interface
