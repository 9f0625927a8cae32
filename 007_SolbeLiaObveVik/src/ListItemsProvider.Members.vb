Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The rows of the list as the virtualizing list pages them.
    ''' </summary>
    Partial Public Class ListItemsProvider
        Implements IItemsProvider(Of DataRow)

        Private Function FetchCount() As Integer Implements IItemsProvider(Of DataRow).FetchCount
            Return FetchAll().Count()
        End Function

        Private Function FetchRowRange(startIndex As Integer, count As Integer) As List(Of DataRow) Implements IItemsProvider(Of DataRow).FetchRange
            Return FetchRange(startIndex, count).ToList()
        End Function

        Private Function ContainsRow(row As DataRow) As Boolean Implements IItemsProvider(Of DataRow).Contains
            Return Contains(row)
        End Function

        Private Function IndexOf(row As DataRow) As Integer Implements IItemsProvider(Of DataRow).IndexOf
            Return FetchAll().ToList().IndexOf(row)
        End Function

    End Class

End Namespace
