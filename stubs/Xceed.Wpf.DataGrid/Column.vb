' Stands in for Xceed's WPF data grid (Xceed.Wpf.DataGrid): a column, its cell editor and binding, the binding of an edit
' template to its cell's content, and an item property. A plain stand-in (WPF UI, not rebuilt): each member holds the
' value set on it.
Imports System.Windows
Imports System.Windows.Data

Namespace Xceed.Wpf.DataGrid

    ''' <summary>A column of the grid: title, field, width, cell template and editor, and the binding of its cells.</summary>
    Public Class Column
        Public Property Title As Object
        Public Property FieldName As String
        Public Property Width As Double
        Public Property CellContentTemplate As DataTemplate
        Public Property CellEditor As CellEditor
        Public Property DisplayMemberBindingInfo As DataGridBindingInfo
    End Class

    ''' <summary>The editor of a column's cells: the template shown while a cell is edited.</summary>
    Public Class CellEditor
        Public Property EditTemplate As DataTemplate
    End Class

    ''' <summary>The binding of a cell editor's template to the content of the cell it edits, both ways.</summary>
    Public Class CellEditorBinding
        Inherits Binding

        Public Sub New()
            MyBase.New("Content")
            RelativeSource = RelativeSource.TemplatedParent
            Mode = BindingMode.TwoWay
        End Sub

    End Class

    ''' <summary>The binding of a column's cells to the row's item.</summary>
    Public Class DataGridBindingInfo
        Public Property Path As PropertyPath
    End Class

    ''' <summary>A property of the grid's items: its name, title, value path and type.</summary>
    Public Class DataGridItemProperty
        Public Property Name As String
        Public Property Title As Object
        Public Property ValuePath As String
        Public Property DataType As Type
    End Class

End Namespace
