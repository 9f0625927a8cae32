
Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The rows of a profile list, read from the profile's list cache: filtered by the values the
    ''' list variable's filters give, optionally distinct over some columns, sorted by one column,
    ''' and narrowed to the rows whose display column matches a typed text.
    ''' </summary>
    Public Class ListItemsProvider

        Private ReadOnly _section As ListSection
        Private ReadOnly _lists As ListsSection
        Private ReadOnly _getListFilter As Func(Of Dictionary(Of String, String))
        Private ReadOnly _displayColumnRef As String
        Private ReadOnly _distinctColumns As New List(Of String)

        Private Sub New(section As ListSection, lists As ListsSection, getListFilter As Func(Of Dictionary(Of String, String)), displayColumnRef As String)
            _section = section
            _lists = lists
            _getListFilter = getListFilter
            _displayColumnRef = displayColumnRef
            IsAscending = True
            FilterMode = SearchFilterMode.Contains
        End Sub

        Public Shared Function Create(section As ListSection, lists As ListsSection, getListFilter As Func(Of Dictionary(Of String, String)), displayColumnRef As String) As ListItemsProvider
            If section Is Nothing Then Return Nothing
            Return New ListItemsProvider(section, lists, getListFilter, displayColumnRef)
        End Function

        ''' <summary>
        ''' The provider for the list of a list variable, showing the variable's display column.
        ''' </summary>
        Public Shared Function Create(variableSection As VariableSection, getListFilter As Func(Of Dictionary(Of String, String))) As ListItemsProvider
            Dim listType = TryCast(variableSection.Type, ListVariableTypeSection)
            If listType Is Nothing OrElse listType.List Is Nothing Then
                Throw New ListNotFoundException(String.Format("The list of variable {0} was not found.", variableSection.Name))
            End If
            Return New ListItemsProvider(listType.List, listType.List.RootSection.Lists, getListFilter, listType.DisplayColumnRef)
        End Function

        Public Property IsDistinct As Boolean

        Public ReadOnly Property DistinctColumns As List(Of String)
            Get
                Return _distinctColumns
            End Get
        End Property

        Public Property IsAscending As Boolean

        Public Property OrderByColumn As String

        Public Property FilterMode As SearchFilterMode

        ''' <summary>
        ''' Only rows whose display column matches this text (as FilterMode says) are given; Nothing
        ''' or empty gives all rows.
        ''' </summary>
        Public Property StartsWithFilter As String

        Public ReadOnly Property DisplayColumnRef As String
            Get
                Return _displayColumnRef
            End Get
        End Property

        ''' <summary>
        ''' All rows of the list, in the provider's order.
        ''' </summary>
        Public Function FetchAll() As IEnumerable(Of DataRow)
            Dim rows = ReadRows()
            Dim filter = If(_getListFilter Is Nothing, Nothing, _getListFilter())
            If filter IsNot Nothing Then
                For Each pair In filter
                    Dim key = pair.Key
                    Dim value = pair.Value
                    rows = rows.Where(Function(r) String.Equals(FieldOf(r, key), value, StringComparison.OrdinalIgnoreCase))
                Next
            End If

            If Not String.IsNullOrEmpty(StartsWithFilter) AndAlso Not String.IsNullOrEmpty(_displayColumnRef) Then
                Dim text = StartsWithFilter
                rows = rows.Where(Function(r) Matches(FieldOf(r, _displayColumnRef), text))
            End If

            If IsDistinct Then
                Dim columns = If(_distinctColumns.Count > 0, _distinctColumns.ToList(), New List(Of String) From {_displayColumnRef})
                rows = rows.GroupBy(Function(r) String.Join(ChrW(0), columns.Select(Function(c) FieldOf(r, c)))).Select(Function(g) g.First())
            End If

            If Not String.IsNullOrEmpty(OrderByColumn) Then
                Dim column = OrderByColumn
                rows = If(IsAscending,
                          rows.OrderBy(Function(r) FieldOf(r, column), StringComparer.CurrentCultureIgnoreCase),
                          rows.OrderByDescending(Function(r) FieldOf(r, column), StringComparer.CurrentCultureIgnoreCase))
            End If
            Return rows.ToList()
        End Function

        Public Function FetchRange(start As Integer, count As Integer) As IEnumerable(Of DataRow)
            Return FetchAll().Skip(start).Take(count).ToList()
        End Function

        Public Function Contains(row As DataRow) As Boolean
            Return FetchAll().Contains(row)
        End Function

        Private Function Matches(value As String, text As String) As Boolean
            If value Is Nothing Then Return False
            Select Case FilterMode
                Case SearchFilterMode.StartsWith
                    Return value.StartsWith(text, StringComparison.CurrentCultureIgnoreCase)
                Case SearchFilterMode.EndsWith
                    Return value.EndsWith(text, StringComparison.CurrentCultureIgnoreCase)
                Case SearchFilterMode.Exact
                    Return String.Equals(value, text, StringComparison.CurrentCultureIgnoreCase)
                Case Else
                    Return value.IndexOf(text, StringComparison.CurrentCultureIgnoreCase) >= 0
            End Select
        End Function

        Private Shared Function FieldOf(row As DataRow, columnRef As String) As String
            Dim value As String = Nothing
            If columnRef IsNot Nothing Then row.Fields.TryGetValue(columnRef, value)
            Return value
        End Function

        ''' <summary>
        ''' Reads the list's rows from the cache database; field keys are the column ids.
        ''' </summary>
        Private Function ReadRows() As IEnumerable(Of DataRow)
            Dim result As New List(Of DataRow)
            Dim nameToId = _section.CreateColumnNameToIdMap()
            Using connection = _lists.OpenConnection()
                Using command = _section.CreateSelectCommand(connection)
                    Using reader = command.ExecuteReader()
                        Dim index = 0
                        While reader.Read()
                            Dim row As New DataRow(_displayColumnRef) With {.Id = index}
                            For i = 0 To reader.FieldCount - 1
                                Dim name = reader.GetName(i)
                                Dim id As String = Nothing
                                If Not nameToId.TryGetValue(name, id) Then id = name
                                row.Fields(id) = If(reader.IsDBNull(i), String.Empty, Convert.ToString(reader.GetValue(i), Globalization.CultureInfo.InvariantCulture))
                            Next
                            result.Add(row)
                            index += 1
                        End While
                    End Using
                End Using
            End Using
            Return result
        End Function

    End Class

End Namespace
