' Holds one row of a selector type list as a map from column reference to text, and reports edits
' to its parent list editor. Rows are either created empty or filled from a stored row without
' raising change notifications. CopyTo writes a value for each of the parent's current columns
' into a target row.
Imports SolbeLia.ObveVik

Public Class SelectorTypeRowEditorPresenter
    Private _parent As SelectorTypeListEditorPresenter
    Private _columnValues As New Dictionary(Of String, String)
    Public Sub New(parent As SelectorTypeListEditorPresenter)
        _parent = parent
    End Sub

    Public Sub New(parent As SelectorTypeListEditorPresenter, source As SolbeLia.ObveVik.SelectorTypeListRow)
        _parent = parent
        For Each value In source.Values
            ' Loading passes notify False, so building a row from stored data does not mark the
            ' editor dirty.
            SetColumnValue(value.ColumnRef, value.Value, False)
        Next
    End Sub

    Private Sub SetColumnValue(ByVal columnRef As String, ByVal value As String, notify As Boolean)
        ' A repeated column reference overwrites the earlier value instead of failing on a
        ' duplicate key.
        If Not _columnValues.ContainsKey(columnRef) Then
            _columnValues.Add(columnRef, value)
        Else
            _columnValues(columnRef) = value
        End If

        If notify Then
            UserMadeChanges()
        End If
    End Sub

    Public Sub CopyTo(ByVal target As SelectorTypeListRow)
        ' Only the parent's current columns are written. A stored value for a column no longer
        ' listed is dropped, and a column with no value gets an empty string.
        For Each column In _parent.Columns
            Dim columnValue As String = String.Empty

            If _columnValues.ContainsKey(column.Id) Then
                columnValue = _columnValues(column.Id)
            End If
            target.Value(column.Id) = columnValue
        Next
    End Sub

    Public Sub UserMadeChanges()
        If _parent Is Nothing Then Return
        _parent.UserMadeChanges()
    End Sub

    Default Public Property ColumnValue(ByVal columnRef As String) As String
        Get
            If Not _columnValues.ContainsKey(columnRef) Then
                ' A missing column reads as the literal text "NOT FOUND", whereas CopyTo writes an
                ' empty string for that same case.
                Return "NOT FOUND"
            Else
                Return _columnValues(columnRef)
            End If

        End Get
        Set(value As String)
            ' Indexer writes pass notify True, so they always report a change, even when the value
            ' is the same.
            SetColumnValue(columnRef, value, True)
        End Set
    End Property

End Class

Public Class ColumnDefinition
    Public Id As String
    Public Name As String
End Class
