' Stands in for QuaneniaSoftware.Windows.Controls.Grids.PropertyGrid of the QuaneniaSoftware Grids for WPF library: a
' control that holds the objects whose properties it shows (DataObjects) and hands them back.
Imports System.Collections
Imports System.Windows
Imports System.Windows.Controls

Namespace QuaneniaSoftware.Windows.Controls.Grids

    Public Class PropertyGrid
        Inherits Control

        Public Shared ReadOnly DataObjectsProperty As DependencyProperty =
            DependencyProperty.Register("DataObjects", GetType(IEnumerable), GetType(PropertyGrid))

        ''' <summary>The objects whose properties the grid shows.</summary>
        Public Property DataObjects As IEnumerable
            Get
                Return DirectCast(GetValue(DataObjectsProperty), IEnumerable)
            End Get
            Set(value As IEnumerable)
                SetValue(DataObjectsProperty, value)
            End Set
        End Property

    End Class

End Namespace
