' Observable list of document presenters that adds a lookup from a CAD document to the presenter
' wrapping it.
Namespace CopyMode
Public Class DocumentPresenterCollection
    Inherits ObjectModel.ObservableCollection(Of IDocumentPresenter)

    Default Public ReadOnly Property Item(document As Cad.IDocument) As IDocumentPresenter
        Get
            ' Scans the list in order and compares with Is, so only the same document instance
            ' matches. It returns Nothing when none matches and the first presenter when several
            ' do.
            Dim documentPresenter As IDocumentPresenter = (From dp As IDocumentPresenter In Me Where dp.Document Is document).FirstOrDefault
            Return documentPresenter
        End Get
    End Property
End Class
End Namespace
