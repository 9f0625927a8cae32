' Stands in for Xceed's WPF data grid (Xceed.Wpf.DataGrid): the XAML namespace http://schemas.xceed.com/wpf/xaml/datagrid,
' DataGridControl and its Row. A plain stand-in (WPF UI, not rebuilt): the control is an ItemsControl that keeps its
' columns, current column and selected item; it makes no rows and raises nothing of its own.
Imports System.Collections.ObjectModel
Imports System.Windows.Controls
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/datagrid", "Xceed.Wpf.DataGrid")>

Namespace Xceed.Wpf.DataGrid

    ''' <summary>The grid: its items (ItemsControl), columns, current column and selected item.</summary>
    Public Class DataGridControl
        Inherits ItemsControl

        Private ReadOnly _columns As New ObservableCollection(Of Column)

        Public ReadOnly Property Columns As ObservableCollection(Of Column)
            Get
                Return _columns
            End Get
        End Property

        Public Property CurrentColumn As Column

        Public Property SelectedItem As Object

        ''' <summary>Begins editing the current cell; the stand-in has no cells to edit.</summary>
        Public Sub BeginEdit()
        End Sub

    End Class

    ''' <summary>A row of the grid; its DataContext is the item it shows.</summary>
    Public Class Row
        Inherits Control
    End Class

End Namespace
