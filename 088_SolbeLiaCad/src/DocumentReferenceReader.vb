''' <summary>
''' Abstract base for readers that list the document references reachable through a
''' Cad.Configuration. Subclasses implement Read with a cancellation token, and the parameterless
''' Read delegates to it. SubmitFeed forwards feeds to the configuration given at construction.
''' Dispose clears that reference after base disposal, so Configuration returns Nothing afterwards
''' and SubmitFeed works only before Dispose.
''' </summary>
Public MustInherit Class DocumentReferenceReader
    Inherits Library.ObservableBase(Of Interfaces.Cad.IDocumentFeed)
    Implements Interfaces.Cad.IDocumentReferenceReader

    Private _configuration As Cad.Configuration

    Public MustOverride Function Read(ByVal cancellationToken As System.Threading.CancellationToken) As System.Collections.Generic.IEnumerable(Of Interfaces.Cad.IDocumentReference) Implements Interfaces.Cad.IDocumentReferenceReader.Read

    Public ReadOnly Property Configuration As Cad.Configuration
        Get
            Return _configuration
        End Get
    End Property

    Public Function Read() As IEnumerable(Of Interfaces.Cad.IDocumentReference) Implements Interfaces.Cad.IDocumentReferenceReader.Read
        ' The source is created locally and never cancelled, so the token passed on never signals
        ' cancellation.
        Dim cancellationTokenSource As New System.Threading.CancellationTokenSource
        Return Me.Read(cancellationTokenSource.Token)
    End Function

    Protected Sub New(ByVal configuration As Cad.Configuration)
        _configuration = configuration
    End Sub

    Protected Sub SubmitFeed(ByVal feed As Interfaces.Cad.IDocumentFeed)
        Me.Configuration.SubmitFeed(feed)
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        _configuration = Nothing
    End Sub


End Class
