' Abstract reader that holds a concrete Document and exposes it through IDocumentReader. Every
' Read overload funnels into the one abstract Read that subclasses implement. Each feed value sent
' to observers is also submitted to the held document.
Imports System.Threading
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library

Public MustInherit Class DocumentReader : Inherits ObservableBase(Of IDocumentFeed) : Implements IDocumentReader

    Private _document As Document


    Public Sub New(document As Document)
        _document = document
    End Sub

    Public ReadOnly Property Document As IDocument Implements IDocumentReader.Document
        Get
            Return _document
        End Get
    End Property

    Public Function Read(Optional doInvoke As Boolean = True) As IDocument Implements IDocumentReader.Read
        ' A new token source that nothing cancels supplies a token that is never cancelled.
        Return Read(New CancellationTokenSource().Token, doInvoke)
    End Function

    Public Property ReadSheetMetalBodyCutListItems As Boolean = True Implements IDocumentReader.ReadSheetMetalBodyCutListItems

    Public MustOverride Function Read(cancellationToken As CancellationToken, featureCallback As Func(Of IFeature, Boolean), Optional doInvoke As Boolean = True) As IDocument Implements IDocumentReader.Read

    Public Function Read(cancellationToken As CancellationToken, Optional doInvoke As Boolean = True) As IDocument Implements IDocumentReader.Read
        ' The callback ignores the feature and reports True only once cancellation is requested.
        Return Read(cancellationToken, Function(f) cancellationToken.IsCancellationRequested, doInvoke)
    End Function


    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        ' Once cleared, later notifications have no document to submit feeds to.
        _document = Nothing
    End Sub

    Protected Overrides Sub NotifyOnNext(value As IDocumentFeed)
        MyBase.NotifyOnNext(value)
        ' Observers are notified first, then the document receives the same feed.
        _document.SubmitFeed(value)
    End Sub
End Class
