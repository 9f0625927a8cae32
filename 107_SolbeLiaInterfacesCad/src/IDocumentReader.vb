Imports System.Threading

''' <summary>
''' Reads a document and pushes what it reads as document feeds.
''' </summary>
Public Interface IDocumentReader
    Inherits IObservable(Of IDocumentFeed), IDisposable

    ReadOnly Property Document As IDocument
    Property ReadSheetMetalBodyCutListItems As Boolean

    Function Read(Optional ByVal doInvoke As Boolean = True) As IDocument
    Function Read(ByVal cancellationToken As CancellationToken, Optional ByVal doInvoke As Boolean = True) As IDocument
    Function Read(ByVal cancellationToken As CancellationToken, ByVal featureCallback As Func(Of IFeature, Boolean), Optional ByVal doInvoke As Boolean = True) As IDocument
End Interface
