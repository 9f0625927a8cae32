Imports System.Collections
Imports System.Collections.ObjectModel

''' <summary>
''' The rows the grid shows, the row selected, the template of a row's details and the groups of
''' rows, as the BOM and configuration views set them.
''' </summary>
Partial Public Class TableViewGridView

    Public Shared ReadOnly ItemsSourceProperty As DependencyProperty =
        DependencyProperty.Register("ItemsSource", GetType(IEnumerable), GetType(TableViewGridView))

    Public Shared ReadOnly SelectedIndexProperty As DependencyProperty =
        DependencyProperty.Register("SelectedIndex", GetType(Integer), GetType(TableViewGridView),
                                    New FrameworkPropertyMetadata(-1, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))

    Public Shared ReadOnly RowDetailsTemplateProperty As DependencyProperty =
        DependencyProperty.Register("RowDetailsTemplate", GetType(DataTemplate), GetType(TableViewGridView))

    Private ReadOnly _groups As New ObservableCollection(Of TableViewGroup)

    Public Property ItemsSource As IEnumerable
        Get
            Return CType(GetValue(ItemsSourceProperty), IEnumerable)
        End Get
        Set(value As IEnumerable)
            SetValue(ItemsSourceProperty, value)
        End Set
    End Property

    Public Property SelectedIndex As Integer
        Get
            Return CInt(GetValue(SelectedIndexProperty))
        End Get
        Set(value As Integer)
            SetValue(SelectedIndexProperty, value)
        End Set
    End Property

    Public Property RowDetailsTemplate As DataTemplate
        Get
            Return CType(GetValue(RowDetailsTemplateProperty), DataTemplate)
        End Get
        Set(value As DataTemplate)
            SetValue(RowDetailsTemplateProperty, value)
        End Set
    End Property

    Public ReadOnly Property Groups As ObservableCollection(Of TableViewGroup)
        Get
            Return _groups
        End Get
    End Property

End Class
