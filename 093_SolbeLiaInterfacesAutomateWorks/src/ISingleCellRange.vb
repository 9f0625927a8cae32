''' <summary>
''' Single-cell range with a read-write value and row and column numbers, whose whole column or row
''' is returned as a list range.
''' </summary>
Public Interface ISingleCellRange
    Inherits IRange

    Property Value As Object
    ReadOnly Property RowNumber As Integer
    ReadOnly Property ColumnNumber As Integer
    Function GetColumn() As IListRange
    Function GetRow() As IListRange

End Interface
