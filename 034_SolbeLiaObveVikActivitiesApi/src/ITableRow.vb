''' <summary>
''' Row whose cell strings are read and written by integer column index through the default
''' property.
''' </summary>
Public Interface ITableRow

    Default Property Value(ByVal columnIndex As Integer) As String

End Interface
