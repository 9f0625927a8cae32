''' <summary>
''' Reads document references, with or without a cancellation token, and pushes IDocumentFeed items
''' to observers.
''' </summary>
Public Interface IDocumentReferenceReader
    Inherits IObservable(Of IDocumentFeed), IDisposable

    Function Read() As IEnumerable(Of IDocumentReference)
    Function Read(ByVal cancellationToken As Threading.CancellationToken) As IEnumerable(Of IDocumentReference)
End Interface
