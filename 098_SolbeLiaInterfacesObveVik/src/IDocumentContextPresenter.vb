''' <summary>
''' A document context shown by name and by its CAD context type.
''' </summary>
Public Interface IDocumentContextPresenter
    Inherits Application.IPresenter
    ReadOnly Property ContextName() As String
    ReadOnly Property ContextType() As Cad.DocumentContextType
End Interface
