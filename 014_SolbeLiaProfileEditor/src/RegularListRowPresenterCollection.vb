' Removing an item also removes its underlying table row before dropping the presenter.
Imports System.Collections.ObjectModel

Public Class RegularListRowPresenterCollection
    Inherits ObservableCollection(Of RegularListRowPresenter)

    Protected Overrides Sub RemoveItem(index As Integer)
        Me(index).Row.Remove()
        MyBase.RemoveItem(index)
    End Sub

End Class
