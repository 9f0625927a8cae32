''' <summary>
''' A document manager mode with a title.
''' </summary>
Public Interface IPropertiesModePresenter
    Inherits IDocumentManagerModePresenter
    ReadOnly Property Title() As String
End Interface
