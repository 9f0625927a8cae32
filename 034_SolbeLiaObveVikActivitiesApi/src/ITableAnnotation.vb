' Disposable table with a layer name, row and column counts and a row enumerator; dispose it once
' reading is done.
Imports System.Collections.Generic

Public Interface ITableAnnotation
    Inherits IDisposable

    ReadOnly Property LayerName As String

    ReadOnly Property Rows As Integer
    ReadOnly Property Columns As Integer
    Function CreateRowEnumerator() As IEnumerator(Of ITableRow)

End Interface
