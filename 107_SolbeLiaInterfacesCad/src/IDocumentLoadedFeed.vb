Public Interface IDocumentLoadedFeed
    Inherits IDocumentContextFeed
End Interface
