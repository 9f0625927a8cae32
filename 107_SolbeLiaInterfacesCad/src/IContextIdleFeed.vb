Public Interface IContextIdleFeed
    Inherits IDocumentContextFeed
End Interface
