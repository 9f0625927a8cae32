Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports SolbeLia.Wpf
Imports Xunit

Public Class SortableObservableCollectionTests

    ''' <summary>
    ''' Sorting rearranges the items in place: a bound list sees only moves, never a reset or a
    ''' remove and add, so its selection and containers stay.
    ''' </summary>
    <Fact>
    Public Sub SortByKeyReordersItemsWithMovesOnly()
        Dim files As New SortableObservableCollection(Of String) From {"c.sldprt", "a.sldasm", "b.slddrw"}
        Dim actions As New List(Of NotifyCollectionChangedAction)
        AddHandler files.CollectionChanged, Sub(s, e) actions.Add(e.Action)

        files.Sort(Function(name) name.Substring(0, 1))

        Assert.Equal(New String() {"a.sldasm", "b.slddrw", "c.sldprt"}, files.ToArray())
        Assert.All(actions, Sub(action) Assert.Equal(NotifyCollectionChangedAction.Move, action))
    End Sub

End Class
