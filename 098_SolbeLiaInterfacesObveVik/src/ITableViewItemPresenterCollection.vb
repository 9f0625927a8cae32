''' <summary>
''' Provides observable collections for table-view item presenters and tabs, and read-only wrappers
''' over item and column lists; each wrapper mirrors the list it wraps and raises notifications when
''' that list changes.
''' </summary>
Public Class ReadOnlyTableViewItemPresenterCollection
    Inherits System.Collections.ObjectModel.ReadOnlyObservableCollection(Of ITableViewItemPresenter)

    Sub New(ByVal list As System.Collections.ObjectModel.ObservableCollection(Of ITableViewItemPresenter))
        MyBase.New(list)
    End Sub

End Class

Public Class TableViewItemPresenterCollection
    Inherits System.Collections.ObjectModel.ObservableCollection(Of ITableViewItemPresenter)

End Class

Public Class TableViewTabCollection
    Inherits System.Collections.ObjectModel.ObservableCollection(Of ITableViewTabPresenter)
End Class

''' <summary>
''' Read-only view over columns; columns can only be changed through the list passed to the
''' constructor.
''' </summary>
Public Class ColumnCollection
    Inherits System.Collections.ObjectModel.ReadOnlyObservableCollection(Of ITableViewColumn)

    Sub New(ByVal list As System.Collections.ObjectModel.ObservableCollection(Of ITableViewColumn))
        MyBase.New(list)
    End Sub

End Class
