''' <summary>
''' Wraps an observable list of feature presenters as a read-only view; edits to the wrapped list
''' show through and raise change notifications.
''' </summary>
Public Class ReadOnlyFeaturePresenterCollection
    Inherits System.Collections.ObjectModel.ReadOnlyObservableCollection(Of IFeaturePresenter)

    Sub New(ByVal list As System.Collections.ObjectModel.ObservableCollection(Of IFeaturePresenter))
        MyBase.New(list)
    End Sub

End Class

Public Class FeaturePresenterCollection
    Inherits System.Collections.ObjectModel.ObservableCollection(Of IFeaturePresenter)

End Class
