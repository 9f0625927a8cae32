Imports System.Collections
Imports System.Collections.Generic
Imports System.Collections.Specialized

''' <summary>
''' A read-only list over an IItemsProvider: the count is fetched once, and items are fetched a page
''' at a time when first read.
''' </summary>
Partial Public Class VirtualizingList(Of T)

    Private Const PageSize As Integer = 100

    Private ReadOnly _itemsProvider As IItemsProvider(Of T)
    Private ReadOnly _pages As New Dictionary(Of Integer, List(Of T))
    Private _count As Integer = -1

    Public Sub New(itemsProvider As IItemsProvider(Of T))
        If itemsProvider Is Nothing Then Throw New ArgumentNullException(NameOf(itemsProvider))
        _itemsProvider = itemsProvider
    End Sub

    Public Event CollectionChanged As NotifyCollectionChangedEventHandler Implements INotifyCollectionChanged.CollectionChanged

    Public ReadOnly Property ItemsProvider As IItemsProvider(Of T)
        Get
            Return _itemsProvider
        End Get
    End Property

    Public ReadOnly Property Count As Integer Implements ICollection.Count, ICollection(Of T).Count
        Get
            If _count < 0 Then _count = _itemsProvider.FetchCount()
            Return _count
        End Get
    End Property

    Default Public Property Item(index As Integer) As T Implements IList(Of T).Item
        Get
            If index < 0 OrElse index >= Count Then Throw New ArgumentOutOfRangeException(NameOf(index))
            Dim pageIndex = index \ PageSize
            Dim page As List(Of T) = Nothing
            If Not _pages.TryGetValue(pageIndex, page) Then
                page = _itemsProvider.FetchRange(pageIndex * PageSize, Math.Min(PageSize, Count - pageIndex * PageSize))
                _pages(pageIndex) = page
            End If
            Return page(index Mod PageSize)
        End Get
        Set(value As T)
            Throw New NotSupportedException()
        End Set
    End Property

    Private Property IList_Item(index As Integer) As Object Implements IList.Item
        Get
            Return Me(index)
        End Get
        Set(value As Object)
            Throw New NotSupportedException()
        End Set
    End Property

    Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        Return New VirtualEnumerator(Me)
    End Function

    Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

    Public Function Contains(item As T) As Boolean Implements ICollection(Of T).Contains
        Return _itemsProvider.Contains(item)
    End Function

    Private Function IList_Contains(value As Object) As Boolean Implements IList.Contains
        Return Contains(CType(value, T))
    End Function

    Public Function IndexOf(item As T) As Integer Implements IList(Of T).IndexOf
        Return _itemsProvider.IndexOf(item)
    End Function

    Private Function IList_IndexOf(value As Object) As Integer Implements IList.IndexOf
        Return IndexOf(CType(value, T))
    End Function

    Public Sub CopyTo(array() As T, arrayIndex As Integer) Implements ICollection(Of T).CopyTo
        For i = 0 To Count - 1
            array(arrayIndex + i) = Me(i)
        Next
    End Sub

    Private Sub ICollection_CopyTo(array As Array, index As Integer) Implements ICollection.CopyTo
        For i = 0 To Count - 1
            array.SetValue(Me(i), index + i)
        Next
    End Sub

    Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of T).IsReadOnly, IList.IsReadOnly
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property IsFixedSize As Boolean Implements IList.IsFixedSize
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property IsSynchronized As Boolean Implements ICollection.IsSynchronized
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property SyncRoot As Object Implements ICollection.SyncRoot
        Get
            Return Me
        End Get
    End Property

    Public Sub Add(item As T) Implements ICollection(Of T).Add
        Throw New NotSupportedException()
    End Sub

    Private Function IList_Add(value As Object) As Integer Implements IList.Add
        Throw New NotSupportedException()
    End Function

    Public Sub Insert(index As Integer, item As T) Implements IList(Of T).Insert
        Throw New NotSupportedException()
    End Sub

    Private Sub IList_Insert(index As Integer, value As Object) Implements IList.Insert
        Throw New NotSupportedException()
    End Sub

    Public Function Remove(item As T) As Boolean Implements ICollection(Of T).Remove
        Throw New NotSupportedException()
    End Function

    Private Sub IList_Remove(value As Object) Implements IList.Remove
        Throw New NotSupportedException()
    End Sub

    Public Sub RemoveAt(index As Integer) Implements IList(Of T).RemoveAt, IList.RemoveAt
        Throw New NotSupportedException()
    End Sub

    ''' <summary>
    ''' Drops the fetched count and pages, so the next read asks the provider again.
    ''' </summary>
    Public Sub Clear() Implements ICollection(Of T).Clear, IList.Clear
        _count = -1
        _pages.Clear()
        RaiseEvent CollectionChanged(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
    End Sub

End Class
