''' <summary>
''' Shows connection status as an array of document context presenters.
''' </summary>
Public Interface IConnectionStatusPresenter
    Inherits Application.IPresenter
    ReadOnly Property Contexts() As IDocumentContextPresenter()
End Interface
