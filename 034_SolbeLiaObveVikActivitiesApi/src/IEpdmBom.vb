' A bill of materials exposed only as an enumerable sequence of rows.
Imports System.Collections.Generic

Public Interface IEpdmBom
    ReadOnly Property Rows As IEnumerable(Of IEpdmBomRow)
End Interface
