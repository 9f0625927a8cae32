#Region " Imports "

Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Linq

#End Region ' Imports


Public Class SortableObservableCollection(Of T)

    Inherits ObservableCollection(Of T)


#Region " Methods "

    Public Sub Sort(ByVal comparer As IComparer(Of T))
        ' The identity selector orders the items themselves with the given comparer.
        Me.Sort(Of T)(Function(x) x, comparer)
    End Sub

    Public Sub Sort(Of TKey)(ByVal selector As Func(Of T, TKey))
        Me.InternalSort(Me.Items.OrderBy(selector))
    End Sub

    Public Sub Sort(Of TKey)(ByVal selector As Func(Of T, TKey), ByVal comparer As IComparer(Of TKey))
        Me.InternalSort(Me.Items.OrderBy(selector, comparer))
    End Sub

    Private Sub InternalSort(ByVal items As IEnumerable(Of T))
        ' The list is built first because OrderBy is deferred over Items, which Move
        ' rearranges.
        Dim sortedItems = items.ToList()

        ' After step i, positions 0 to i hold their final items; e.g. c,a,b becomes a,c,b,
        ' then a,b,c. Each item causes one Move notification. The search starts at i, so equal
        ' items resolve to an occurrence not yet placed.
        For i As Integer = 0 To sortedItems.Count - 1
            Dim j As Integer = i
            While Not EqualityComparer(Of T).Default.Equals(Me.Items(j), sortedItems(i))
                j += 1
            End While
            Me.Move(j, i)
        Next
    End Sub


#End Region ' Methods

End Class
