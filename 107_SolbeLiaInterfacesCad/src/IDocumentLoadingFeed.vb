Public Interface IDocumentLoadingFeed
    Inherits IDocumentContextFeed
End Interface
