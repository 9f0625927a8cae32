''' <summary>
''' Document-context feed that also reports an Integer Reason for the close.
''' </summary>
Public Interface IDocumentClosedFeed
    Inherits IDocumentContextFeed

    ReadOnly Property Reason As Integer
End Interface
