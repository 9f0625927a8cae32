Public Interface IDocumentDestroyedFeed
    Inherits IDocumentContextFeed
End Interface
