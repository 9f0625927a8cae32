' Describes a table column's header, value data type and read-only state.
Imports SolbeLia.Interfaces.Cad

Public Interface ITableViewColumn

    ReadOnly Property Header As String

    ReadOnly Property DataType As Type

    ReadOnly Property IsReadOnly As Boolean

End Interface
