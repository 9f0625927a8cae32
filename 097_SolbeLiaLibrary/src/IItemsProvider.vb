''' <summary>
''' Supplies a total item count and index-based ranges of items, plus membership and position
''' lookups.
''' </summary>
Public Interface IItemsProvider(Of T)
    Function FetchCount() As Integer
    Function FetchRange(ByVal startIndex As Integer, ByVal count As Integer) As List(Of T)
    Function Contains(ByVal row As T) As Boolean
    Function IndexOf(ByVal row As T) As Integer
End Interface
