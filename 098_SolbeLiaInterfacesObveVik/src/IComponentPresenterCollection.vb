''' <summary>
''' Holds component presenters in an observable list with a read-only wrapper that mirrors the
''' wrapped list's edits, and defines event arguments that report which items were added to and
''' removed from a selection.
''' </summary>
Public Class ComponentPresenterCollection
    Inherits System.Collections.ObjectModel.ObservableCollection(Of IComponentPresenter)

End Class

Public Class ReadOnlyComponentPresenterCollection
    Inherits System.Collections.ObjectModel.ReadOnlyObservableCollection(Of IComponentPresenter)

    Sub New(ByVal list As System.Collections.ObjectModel.ObservableCollection(Of IComponentPresenter))
        MyBase.New(list)
    End Sub

End Class

Public Class SelectionsChangedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Either list may be Nothing and is then replaced by an empty array, so handlers can enumerate
    ''' both without null checks; passing Nothing for removedItems gives RemovedItems.Count = 0. The
    ''' given lists are kept by reference, not copied.
    ''' </summary>
    Sub New(ByVal addedItems As System.Collections.IList, ByVal removedItems As System.Collections.IList)
        _AddedItems = addedItems
        _RemovedItems = removedItems

        If _AddedItems Is Nothing Then _AddedItems = New Object() {}
        If _RemovedItems Is Nothing Then _RemovedItems = New Object() {}
    End Sub

    Private _AddedItems As System.Collections.IList
    Public ReadOnly Property AddedItems() As System.Collections.IList
        Get
            Return _AddedItems
        End Get
    End Property

    Private _RemovedItems As System.Collections.IList
    Public ReadOnly Property RemovedItems() As System.Collections.IList
        Get
            Return _RemovedItems
        End Get
    End Property

End Class
