Public Interface IDocumentOpenedFeed
    Inherits IDocumentContextFeed
End Interface
