' Contracts for a list range with a Transpose flag and for a multi-cell range with an Object
' value.
Imports System

Public Interface IListRange
    Inherits IRange

    ReadOnly Property Value As System.Collections.IEnumerable
    ReadOnly Property Transpose As Boolean

End Interface

Public Interface IMultiCellRange
    Inherits IRange

    Property Value As Object
End Interface
