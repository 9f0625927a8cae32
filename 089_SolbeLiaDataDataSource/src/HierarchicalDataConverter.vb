' Turns a DataTable with an id column and a parent column into a tree for WPF binding. The
' converter picks a root row and wraps it in a HierarchicalDataItem. Each item finds its children
' the first time Children is read, by matching every row's parent cell against its own id cell,
' and then keeps them. All items share the table and the two column names passed down from the
' converter. Conversion works one way only.
Imports System.Globalization
Imports System.Windows.Data

<ValueConversion(GetType(DataTable), GetType(IHierarchicalDataItem))>
Public Class HierarchicalDataConverter : Implements IValueConverter

    Public Property IdColumnRef As String
    Public Property ParentColumnRef As String

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim dt As DataTable = TryCast(value, DataTable)
        If dt Is Nothing Then Return Binding.DoNothing
        ' Both column names must be set and present in the table; otherwise the binding target
        ' keeps its current value.
        If String.IsNullOrEmpty(Me.IdColumnRef) Or String.IsNullOrEmpty(Me.ParentColumnRef) Then Return Binding.DoNothing
        If Not dt.Columns.Contains(Me.IdColumnRef) Then Return Binding.DoNothing
        If Not dt.Columns.Contains(Me.ParentColumnRef) Then Return Binding.DoNothing

        Dim ditem As HierarchicalDataItem = Nothing

        ' A row counts as a root when its parent cell is DBNull or an empty string. Only the first
        ' such row is used, so a table with several roots shows just one, and a table with none
        ' gives Nothing.
        Dim rows = From r As DataRow In dt.Rows Where r.IsNull(Me.ParentColumnRef) OrElse String.IsNullOrEmpty(CStr(r(Me.ParentColumnRef))) Select r

        If rows.Count > 0 Then
            ditem = New HierarchicalDataItem(dt, rows.First(), _idColumnRef, _parentColumnRef)
        End If

        Return ditem
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

End Class


Public Class HierarchicalDataItemCollection : Inherits List(Of IHierarchicalDataItem)

End Class

Public Class HierarchicalDataItem : Implements IHierarchicalDataItem

    Private _idColumnRef As String
    Private _parentColumnRef As String
    Private _parentTable As DataTable
    Private _children As HierarchicalDataItemCollection
    Private _row As DataRow

    Friend Sub New(parentTable As DataTable, row As DataRow, idColumnRef As String, parentColumnRef As String)
        _parentTable = parentTable
        _row = row
        _idColumnRef = idColumnRef
        _parentColumnRef = parentColumnRef
    End Sub

    Public ReadOnly Property Children As HierarchicalDataItemCollection Implements IHierarchicalDataItem.Children
        Get
            If _children Is Nothing Then
                ResolveChildren()
            End If
            Return _children
        End Get
    End Property

    Private Sub ResolveChildren()
        _children = New HierarchicalDataItemCollection()
        ' Cells are compared as strings: a row whose parent cell is "7" becomes a child of the row
        ' whose id cell is "7". Rows with a null parent cell are skipped.
        Dim rows = From r As DataRow In _parentTable.Rows Where Not r.IsNull(_parentColumnRef) AndAlso String.Equals(CStr(r(_parentColumnRef)), CStr(_row(_idColumnRef)))
        For Each r In rows
            _children.Add(New HierarchicalDataItem(_parentTable, r, _idColumnRef, _parentColumnRef))
        Next
    End Sub

    Public ReadOnly Property DataRow As DataRow
        Get
            Return _row
        End Get
    End Property

End Class
