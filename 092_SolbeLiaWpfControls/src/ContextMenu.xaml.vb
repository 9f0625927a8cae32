' Builds a menu tree from a DataViewSource and records which leaf the user picks. Setting DataView
' copies the plain reference fields into that view source and into a HierarchicalDataConverter,
' then binds ItemsSource to the view source's DataView through the converter. The reference fields
' are read only at that moment, so they must be set before DataView. A mouse press on an item with
' no children stores its HierarchicalDataItem in Value.
Imports System.Windows.Input
Imports SolbeLia.Data
Imports SolbeLia.Interfaces

Partial Public Class ContextMenu
#Region "Properties"

    ''' <summary>
    ''' Changing this rebinds ItemsSource in OnPropertyChanged, and Nothing clears the ItemsSource
    ''' binding.
    ''' </summary>
    Public Shared ReadOnly DataViewProperty As DependencyProperty = DependencyProperty.Register("DataView", GetType(DataViewSource), GetType(ContextMenu), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(Object), GetType(ContextMenu), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly ExpressionProperty As DependencyProperty = DependencyProperty.Register("Expression", GetType(String), GetType(ContextMenu), New FrameworkPropertyMetadata(Nothing))

    Public Property DataView As DataViewSource
            Get
                Return Me.GetValue(DataViewProperty)
            End Get
            Set(ByVal value As DataViewSource)
                Me.SetValue(DataViewProperty, value)
            End Set
    End Property
    Public Property Value As Object
            Get
                Return Me.GetValue(ValueProperty)
            End Get
            Set(ByVal value As Object)
                Me.SetValue(ValueProperty, value)
            End Set
    End Property
    Public Property Expression As String
            Get
                Return Me.GetValue(ExpressionProperty)
            End Get
            Set(ByVal value As String)
                Me.SetValue(ExpressionProperty, value)
            End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Handles the press in the preview phase, before the menu item's own handling. The sender's
    ''' DataContext is read as a HierarchicalDataItem, and a null sender just marks the event
    ''' handled.
    ''' </summary>
    Private Sub MenuItem_PreviewMouseDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        If Not sender Is Nothing Then
            Dim element As FrameworkElement = DirectCast(sender, FrameworkElement)
            Dim item = TryCast(element.DataContext, HierarchicalDataItem)
            ' Returning before e.Handled is set lets the press keep routing to the menu item as
            ' usual.
            If item.HasChildren Then
                'Item is non selectable if there is a child.
                Return
            Else
                Me.Value = item
            End If
        End If
        ' Marking the press handled stops it here, after a leaf has been stored in Value.
        e.Handled = True
    End Sub

#Region "TEST"
    Private Sub ShowContextMenu()
        Me.IsOpen = True
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ShowContextMenu()
    End Sub
#End Region

#End Region

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' These reference fields are plain fields, not dependency properties. OnPropertyChanged copies
    ''' them when DataView is set, and a later change has no effect until DataView is set again.
    ''' </summary>
    Private _dataSetRef As String
    Public Property DataSetRef() As String
        Get
            Return _dataSetRef
        End Get
        Set(ByVal value As String)
            _dataSetRef = value
        End Set
    End Property
    Private _dataTableRef As String
    Public Property DataTableRef() As String
        Get
            Return _dataTableRef
        End Get
        Set(ByVal value As String)
            _dataTableRef = value
        End Set
    End Property
    Private _groupColumnRef As String
    Public Property GroupColumnRef() As String
        Get
            Return _groupColumnRef
        End Get
        Set(ByVal value As String)
            _groupColumnRef = value
        End Set
    End Property
    Private _idColumRef As String
    Public Property IdColumnRef() As String
        Get
            Return _idColumRef
        End Get
        Set(ByVal value As String)
            _idColumRef = value
        End Set
    End Property
    Private _parentColumnRef As String
    Public Property ParentColumnRef() As String
        Get
            Return _parentColumnRef
        End Get
        Set(ByVal value As String)
            _parentColumnRef = value
        End Set
    End Property
    Private _dataColumnRef As String
    Public Property DataColumnRef() As String
        Get
            Return _dataColumnRef
        End Get
        Set(ByVal value As String)
            _dataColumnRef = value
        End Set
    End Property
    Private _displayMemberColumnRef As String
    Public Property DisplayMemberColumnRef() As String
        Get
            Return _displayMemberColumnRef
        End Get
        Set(ByVal value As String)
            _displayMemberColumnRef = value
        End Set
    End Property

    ''' <summary>
    ''' The wrapper has only a getter, so a value can only come from SetValue on
    ''' DisplayMemberBindingProperty; the same holds for ValueBinding.
    ''' </summary>
    Public Shared ReadOnly DisplayMemberBindingProperty As DependencyProperty = DependencyProperty.Register("DisplayMemberBinding", GetType(Binding), GetType(ContextMenu), New FrameworkPropertyMetadata(Nothing))
    Public ReadOnly Property DisplayMemberBinding() As Binding
        Get
            Return DirectCast(Me.GetValue(DisplayMemberBindingProperty), Binding)
        End Get
    End Property

    Public Shared ReadOnly ValueBindingProperty As DependencyProperty = DependencyProperty.Register("ValueBinding", GetType(Binding), GetType(ContextMenu), New FrameworkPropertyMetadata(Nothing))
    Public ReadOnly Property ValueBinding() As Binding
        Get
            Return DirectCast(Me.GetValue(ValueBindingProperty), Binding)
        End Get
    End Property

    ''' <summary>
    ''' The base call runs first, and the rest reacts only to DataView changes.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        If e.Property Is DataViewProperty Then
            If e.NewValue Is Nothing Then
                BindingOperations.ClearBinding(Me, ItemsControl.ItemsSourceProperty)
            Else
                Dim viewSource As DataViewSource = DirectCast(e.NewValue, DataViewSource)
                ' Both references are copied now, so the view source uses the values current at
                ' this moment.
                viewSource.DataSetRef = _dataSetRef
                viewSource.DataTableRef = _dataTableRef
                ' The view source's DataContext follows this menu's DataContext, so both share one
                ' data context.
                Dim dataContextBinding As New Binding("DataContext") With {.Source = Me, .BindsDirectlyToSource = True}
                viewSource.SetBinding(FrameworkElement.DataContextProperty, dataContextBinding)

                ' ItemsSource follows the view source's DataView through the converter. The
                ' converter receives the id, parent, group, display and value column references,
                ' with DataColumnRef going in as ValueColumnRef.
                Dim dataViewBinding As New Binding("DataView") With {.BindsDirectlyToSource = True, .Source = viewSource}
                Dim converter As New HierarchicalDataConverter With { _
                        .IdColumnRef = Me._idColumRef, _
                        .ParentColumnRef = _parentColumnRef, _
                        .GroupColumnRef = Me._groupColumnRef, _
                        .DisplayMemberColumnRef = Me._displayMemberColumnRef, _
                        .ValueColumnRef = Me._dataColumnRef}
                dataViewBinding.Converter = converter
                Me.SetBinding(ItemsControl.ItemsSourceProperty, dataViewBinding)
            End If
        End If
    End Sub

End Class
