''' <summary>
''' A document feed that reports a change read from or made to the document.
''' </summary>
Public Interface IDocumentUpdateFeed
    Inherits IDocumentFeed
End Interface
