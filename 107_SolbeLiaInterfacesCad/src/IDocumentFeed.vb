''' <summary>
''' Document-context feed that also carries the affected IDocument.
''' </summary>
Public Interface IDocumentFeed
    Inherits IDocumentContextFeed

    ReadOnly Property Document As IDocument
End Interface
