' Observable list of document parameter presenters, so bound views see additions and removals.
Namespace CopyMode
Public Class DocumentParameterPresenterCollection
    Inherits ObjectModel.ObservableCollection(Of IDocumentParameterPresenter)
End Class
End Namespace
