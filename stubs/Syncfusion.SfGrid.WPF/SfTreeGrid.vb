' Stands in for Syncfusion.SfGrid.WPF (Syncfusion's tree grid): SfTreeGrid, its view of nodes, TreeNode and the text and
' template columns, with the members SolbeLia's views use. A plain control: it keeps its items, columns and selection,
' and makes one node for each item of ItemsSource (children are not read).
Imports System.Collections
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Windows
Imports System.Windows.Controls

Namespace Syncfusion.UI.Xaml.TreeGrid

    ''' <summary>A row of the tree grid: the item it shows, its parent and its children.</summary>
    Public Class TreeNode

        Private ReadOnly _childNodes As New List(Of TreeNode)

        Public Sub New(item As Object, parentNode As TreeNode)
            Me.Item = item
            Me.ParentNode = parentNode
            If parentNode IsNot Nothing Then parentNode._childNodes.Add(Me)
        End Sub

        Public ReadOnly Property Item As Object
        Public ReadOnly Property ParentNode As TreeNode

        Public ReadOnly Property ChildNodes As IList(Of TreeNode)
            Get
                Return _childNodes
            End Get
        End Property

        Public ReadOnly Property Level As Integer
            Get
                Return If(ParentNode Is Nothing, 0, ParentNode.Level + 1)
            End Get
        End Property

    End Class

    ''' <summary>The nodes the grid shows, top-level nodes first.</summary>
    Public Class TreeGridView

        Private ReadOnly _nodes As New List(Of TreeNode)

        Public ReadOnly Property Nodes As IList(Of TreeNode)
            Get
                Return _nodes
            End Get
        End Property

    End Class

    ''' <summary>A column of the tree grid: which member it shows and the templates of its cells.</summary>
    Public MustInherit Class TreeGridColumn
        Inherits DependencyObject

        Public Property MappingName As String
        Public Property HeaderText As String
        Public Property Width As Double = Double.NaN
        Public Property AllowEditing As Boolean
        Public Property CellTemplate As DataTemplate
        Public Property CellTemplateSelector As DataTemplateSelector
        Public Property EditTemplate As DataTemplate
        Public Property EditTemplateSelector As DataTemplateSelector

    End Class

    Public Class TreeGridTextColumn
        Inherits TreeGridColumn
    End Class

    Public Class TreeGridTemplateColumn
        Inherits TreeGridColumn
    End Class

    ''' <summary>The tree grid: its items, columns, selection and nodes.</summary>
    Public Class SfTreeGrid
        Inherits Control

        Public Shared ReadOnly ItemsSourceProperty As DependencyProperty =
            DependencyProperty.Register("ItemsSource", GetType(IEnumerable), GetType(SfTreeGrid), New PropertyMetadata(Nothing, AddressOf OnItemsSourceChanged))

        Public Shared ReadOnly SelectedIndexProperty As DependencyProperty =
            DependencyProperty.Register("SelectedIndex", GetType(Integer), GetType(SfTreeGrid), New FrameworkPropertyMetadata(-1, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))

        Private ReadOnly _columns As New ObservableCollection(Of TreeGridColumn)
        Private ReadOnly _view As New TreeGridView()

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

        Public ReadOnly Property Columns As ObservableCollection(Of TreeGridColumn)
            Get
                Return _columns
            End Get
        End Property

        Public ReadOnly Property View As TreeGridView
            Get
                Return _view
            End Get
        End Property

        Private Shared Sub OnItemsSourceChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim grid = DirectCast(d, SfTreeGrid)
            Dim oldItems = TryCast(e.OldValue, INotifyCollectionChanged)
            If oldItems IsNot Nothing Then RemoveHandler oldItems.CollectionChanged, AddressOf grid.Items_CollectionChanged
            Dim newItems = TryCast(e.NewValue, INotifyCollectionChanged)
            If newItems IsNot Nothing Then AddHandler newItems.CollectionChanged, AddressOf grid.Items_CollectionChanged
            grid.RefreshNodes()
        End Sub

        Private Sub Items_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            RefreshNodes()
        End Sub

        Private Sub RefreshNodes()
            _view.Nodes.Clear()
            If ItemsSource Is Nothing Then Return
            For Each item In ItemsSource
                _view.Nodes.Add(New TreeNode(item, Nothing))
            Next
        End Sub

    End Class

End Namespace
