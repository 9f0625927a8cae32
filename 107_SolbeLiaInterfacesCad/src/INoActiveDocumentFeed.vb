Public Interface INoActiveDocumentFeed
    Inherits IDocumentContextFeed
End Interface
