Imports System.Collections.ObjectModel
Imports System.Collections.Generic
Imports System.Linq

''' <summary>
''' Sorts by moving items, so bound views get Move notifications instead of a Reset, and item
''' instances are kept.
''' </summary>
Public Class SortableObservableCollection(Of T)
    Inherits DispatcherCollection(Of T)

#Region "Public Methods"

    ''' <summary>
    ''' Sorts items in the collection.
    ''' </summary>
    ''' <param name="comparer">
    ''' Interface used to determine the instance order.
    ''' </param>
    Public Sub Sort(ByVal comparer As IComparer(Of T))
        ' An identity selector lets the comparer order the items themselves.
        Me.Sort(Of T)(Function(x) x, comparer)
    End Sub

    ''' <summary>
    ''' Sorts items in the collection.
    ''' </summary>
    ''' <typeparam name="TKey">Type of property used by selector to determine order</typeparam>
    ''' <param name="selector">
    ''' Function attributed with the property used to determine the instance order.
    ''' </param>
    Public Sub Sort(Of TKey)(ByVal selector As Func(Of T, TKey))
        Me.InternalSort(Enumerable.OrderBy(Of T, TKey)(Me.Items, selector))
    End Sub

    ''' <summary>
    ''' Sorts items in the collection.
    ''' </summary>
    ''' <typeparam name="TKey">Type of property used by selector to determine order</typeparam>
    ''' <param name="selector">
    ''' Function attributed with the property used to determine the instance order.
    ''' </param>
    ''' <param name="comparer">
    ''' Interface used to determine the instance order.
    ''' </param>
    Public Sub Sort(Of TKey)(ByVal selector As Func(Of T, TKey), ByVal comparer As IComparer(Of TKey))
        Me.InternalSort(Enumerable.OrderBy(Of T, TKey)(Me.Items, selector, comparer))
    End Sub

#End Region

#Region "Private Methods"

    Private Sub InternalSort(ByVal items As IEnumerable(Of T))
        ' Moves must run on the dispatcher thread. Invoke blocks the caller until the sort
        ' finishes there.
        If Me.Dispatcher.Thread Is System.Threading.Thread.CurrentThread Then
            ' Take a snapshot before moving. OrderBy reads Me.Items, which the moves change.
            Dim sortedItems = items.ToList()

            For i As Integer = 0 To sortedItems.Count - 1
                ' Each item goes to its sorted index in turn. For [c,a,b], a moves 1→0, giving
                ' [a,c,b]; b moves 2→1, giving [a,b,c]. The search starts at the sorted index,
                ' so equal items resolve to an occurrence not yet placed.
                Dim j As Integer = i
                While Not EqualityComparer(Of T).Default.Equals(Me.Items(j), sortedItems(i))
                    j += 1
                End While
                Me.Move(j, i)
            Next

        Else
            Me.Dispatcher.Invoke(New Action(Of IEnumerable(Of T))(AddressOf Me.InternalSort), items)
        End If
    End Sub

#End Region

End Class
