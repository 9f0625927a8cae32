Public Interface IActiveDocumentChangedFeed
    Inherits IDocumentContextFeed

    ReadOnly Property DocumentType As DocumentType
End Interface
