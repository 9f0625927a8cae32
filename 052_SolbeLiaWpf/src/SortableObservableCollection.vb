Imports System
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Linq

''' <summary>
''' Provides an ObservableCollection with a Sort-Method
''' </summary>
''' <typeparam name="T">Generic type of collection</typeparam>
Public Class SortableObservableCollection(Of T)
    Inherits ObservableCollection(Of T)

    Public Sub Sort(ByVal comparer As IComparer(Of T))
        ' Uses each item as its own key, so the comparer orders the items directly.
        Sort(Function(x) x, comparer)

    End Sub

    Public Sub Sort(Of TKey)(ByVal selector As Func(Of T, TKey))
        ' OrderBy is stable, so items with equal keys keep their current relative order.
        InternalSort(Items.OrderBy(selector))
    End Sub

    Public Sub Sort(Of TKey)(ByVal selector As Func(Of T, TKey), ByVal comparer As IComparer(Of TKey))
        InternalSort(Items.OrderBy(selector, comparer))
    End Sub

    Private Sub InternalSort(ByVal items As IEnumerable(Of T))
        ' save list of items according to given order
        Dim sortedItems As List(Of T) = items.ToList()

        ' sort
        For i As Integer = 0 To sortedItems.Count - 1
            ' Each item moves to its final index in sorted order, so items already placed are
            ' not shifted again. This raises one Move notification per item. The search starts
            ' at i, so equal items resolve to an occurrence not yet placed.
            Dim j As Integer = i
            While Not EqualityComparer(Of T).Default.Equals(Me.Items(j), sortedItems(i))
                j += 1
            End While
            Move(j, i)
        Next
    End Sub
End Class
