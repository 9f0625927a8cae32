Imports System.ComponentModel
Imports System.Windows.Data

Namespace SolbeLia.ObveVik

    Partial Public MustInherit Class TableViewGridPresenter

        ''' <summary>
        ''' The view the grid shows of its rows: the default view of Items.
        ''' </summary>
        Public ReadOnly Property CollectionView As ListCollectionView
            Get
                Return DirectCast(CollectionViewSource.GetDefaultView(_items), ListCollectionView)
            End Get
        End Property

        ''' <summary>
        ''' Sorts the rows by the column's values in its sort direction; a column without a direction
        ''' gives the rows back their own order.
        ''' </summary>
        Friend Sub ApplySort(column As VariableColumnPresenter)
            If column.SortDirection.HasValue Then
                Dim sign = If(column.SortDirection.Value = ListSortDirection.Ascending, 1, -1)
                CollectionView.CustomSort = Comparer(Of Object).Create(
                    Function(a, b) sign * Collections.Comparer.Default.Compare(column.GetValue(DirectCast(a, TableViewItemPresenter)),
                                                                               column.GetValue(DirectCast(b, TableViewItemPresenter))))
            Else
                CollectionView.CustomSort = Nothing
            End If
        End Sub

    End Class

End Namespace
