' Observable list of document references that adds a check for whether a given presenter is
' already linked under a given reference type.
Namespace CopyMode
Public Class DocumentReferencePresenterCollection
    Inherits ObjectModel.ObservableCollection(Of IDocumentReferencePresenter)

    Public Function Contains(documentPresenter As IDocumentPresenter, referenceType As DocumentReferenceType) As Boolean
        ' The presenter is matched by reference identity and the type by value, so a presenter
        ' already linked under Parent still counts as absent when asked for Child.
        Dim existingReference As IDocumentReferencePresenter = (From ref As IDocumentReferencePresenter In Me Where ref.ReferencedDocument Is documentPresenter And ref.ReferenceType = referenceType).FirstOrDefault
        Return Not existingReference Is Nothing
    End Function
End Class
End Namespace
