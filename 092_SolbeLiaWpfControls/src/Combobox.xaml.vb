' A selector control that lists the rows of a DataViewSource in an inner ComboBox, optionally
' narrowed to one column/value filter, and can open a table editor through an injected service.
' DataSetName and DataTableName live in plain fields: they are copied onto a source when it is
' attached, and pushed onto the attached source's view when they change afterwards. Attaching a
' source binds its DataContext to this control's, binds the ComboBox items to its DataView and
' applies any filter set earlier. Later changes to either filter property rebuild the filter, and
' the EditTable handlers defer entirely to EditorService.
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input

Imports SolbeLia.Interfaces
Imports SolbeLia.Data

Partial Public Class DataTableSelector

    ''' <summary>
    ''' The code here never reads SelectedItem or Value; they change only through SetValue or
    ''' through bindings.
    ''' </summary>
    Public Shared ReadOnly SelectedItemProperty As DependencyProperty =
        DependencyProperty.Register("SelectedItem", GetType(Object), GetType(DataTableSelector),
                                    New FrameworkPropertyMetadata(Nothing))

    Public Shared ReadOnly DisplayMemberPathProperty As DependencyProperty =
        DependencyProperty.Register("DisplayMemberPath", GetType(String), GetType(DataTableSelector),
                                    New FrameworkPropertyMetadata(String.Empty))

    Public Shared ReadOnly ValueProperty As DependencyProperty =
        DependencyProperty.Register("Value", GetType(Object), GetType(DataTableSelector),
                                    New FrameworkPropertyMetadata(Nothing))

    Public Shared ReadOnly IsContradictoryProperty As DependencyProperty =
        DependencyProperty.Register("IsContradictory", GetType(Boolean), GetType(DataTableSelector),
                                    New FrameworkPropertyMetadata(False))

    ''' <summary>
    ''' Unlike the other flags this one defaults to True.
    ''' </summary>
    Public Shared ReadOnly IsEditableProperty As DependencyProperty =
        DependencyProperty.Register("IsEditable", GetType(Boolean), GetType(DataTableSelector),
                                    New FrameworkPropertyMetadata(True))

    Public Shared ReadOnly IsConfigurationSpecificProperty As DependencyProperty =
        DependencyProperty.Register("IsConfigurationSpecific", GetType(Boolean), GetType(DataTableSelector),
                                    New FrameworkPropertyMetadata(False))

    Public Shared ReadOnly IsInvalidInThisContextProperty As DependencyProperty =
        DependencyProperty.Register("IsInvalidInThisContext", GetType(Boolean), GetType(DataTableSelector),
                                    New FrameworkPropertyMetadata(False))

    Public Shared ReadOnly ErrorDescriptionProperty As DependencyProperty =
        DependencyProperty.Register("ErrorDescription", GetType(String), GetType(DataTableSelector),
                                    New FrameworkPropertyMetadata(String.Empty))

    ''' <summary>
    ''' Assigning this property triggers all the wiring in OnPropertyChanged, so setting it is what
    ''' brings data into the ComboBox.
    ''' </summary>
    Public Shared ReadOnly DataViewSourceProperty As DependencyProperty =
        DependencyProperty.Register("DataViewSource", GetType(DataViewSource), GetType(DataTableSelector),
                                    New FrameworkPropertyMetadata(Nothing))

    ''' <summary>
    ''' Both filter properties default to Nothing, and any change to either one rebuilds the filter
    ''' through UpdateDataFilter.
    ''' </summary>
    Public Shared ReadOnly DataFilterColumnNameProperty As DependencyProperty =
        DependencyProperty.Register("DataFilterColumnName", GetType(String), GetType(DataTableSelector),
                                    New FrameworkPropertyMetadata(Nothing))

    Public Shared ReadOnly DataFilterValueProperty As DependencyProperty =
        DependencyProperty.Register("DataFilterValue", GetType(String), GetType(DataTableSelector),
                                    New FrameworkPropertyMetadata(Nothing))

    ''' <summary>
    ''' While this is Nothing the edit command stays disabled, because CanExecute checks it first.
    ''' </summary>
    Public Shared ReadOnly EditorServiceProperty As DependencyProperty =
        DependencyProperty.Register("EditorService", GetType(IDataTableEditorService), GetType(DataTableSelector),
                                    New FrameworkPropertyMetadata(Nothing))

#Region " Properties "

    Public Property SelectedItem() As Object
        Get
            Return GetValue(SelectedItemProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(SelectedItemProperty, value)
        End Set
    End Property

    Public Property DisplayMemberPath() As String
        Get
            Return CStr(GetValue(DisplayMemberPathProperty))
        End Get
        Set(ByVal value As String)
            SetValue(DisplayMemberPathProperty, value)
        End Set
    End Property

    Public Property Value() As Object
        Get
            Return GetValue(ValueProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(ValueProperty, value)
        End Set
    End Property

    Public Property IsContradictory() As Boolean
        Get
            Return CBool(GetValue(IsContradictoryProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsContradictoryProperty, value)
        End Set
    End Property

    Public Property IsEditable() As Boolean
        Get
            Return CBool(GetValue(IsEditableProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsEditableProperty, value)
        End Set
    End Property

    Public Property IsConfigurationSpecific() As Boolean
        Get
            Return CBool(GetValue(IsConfigurationSpecificProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsConfigurationSpecificProperty, value)
        End Set
    End Property

    Public Property IsInvalidInThisContext() As Boolean
        Get
            Return CBool(GetValue(IsInvalidInThisContextProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsInvalidInThisContextProperty, value)
        End Set
    End Property

    Public Property ErrorDescription() As String
        Get
            Return CStr(GetValue(ErrorDescriptionProperty))
        End Get
        Set(ByVal value As String)
            SetValue(ErrorDescriptionProperty, value)
        End Set
    End Property

    Public Property DataViewSource() As DataViewSource
        Get
            Return CType(GetValue(DataViewSourceProperty), DataViewSource)
        End Get
        Set(ByVal value As DataViewSource)
            SetValue(DataViewSourceProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' These names are plain fields rather than dependency properties, so they cannot be bound, but
    ''' they may be set before or after a source is attached.
    ''' </summary>
    Private _dataSetName As String
    Public Property DataSetName() As String
        Get
            Return _dataSetName
        End Get
        Set(ByVal value As String)
            _dataSetName = value
            ' With a source already attached, the new name goes straight to its view; without one,
            ' only the field is kept and OnPropertyChanged copies it when a source arrives.
            If (Not DataViewSource Is Nothing) Then
                DataViewSource.DataView.DataSetRef = _dataSetName
            End If
        End Set
    End Property

    Private _dataTableName As String
    Public Property DataTableName() As String
        Get
            Return _dataTableName
        End Get
        Set(ByVal value As String)
            _dataTableName = value
            If (Not DataViewSource Is Nothing) Then
                DataViewSource.DataView.DataTableRef = _dataTableName
            End If
        End Set
    End Property

    ''' <summary>
    ''' Has no storage of its own: it forwards to the inner ComboBox's DisplayMemberPath, which is
    ''' separate from this control's own DisplayMemberPath dependency property.
    ''' </summary>
    Public Property DataColumnName() As String
        Get
            Return ComboBox.DisplayMemberPath
        End Get
        Set(ByVal value As String)
            ComboBox.DisplayMemberPath = value
        End Set
    End Property

    Public Property DataFilterColumnName() As String
        Get
            Return CStr(GetValue(DataFilterColumnNameProperty))
        End Get
        Set(ByVal value As String)
            SetValue(DataFilterColumnNameProperty, value)
        End Set
    End Property

    Public Property DataFilterValue() As String
        Get
            Return CStr(GetValue(DataFilterValueProperty))
        End Get
        Set(ByVal value As String)
            SetValue(DataFilterValueProperty, value)
        End Set
    End Property

    Public Property EditorService() As IDataTableEditorService
        Get
            Return CType(GetValue(EditorServiceProperty), IDataTableEditorService)
        End Get
        Set(ByVal value As IDataTableEditorService)
            SetValue(EditorServiceProperty, value)
        End Set
    End Property

#End Region

#Region " Overridable Methods "

    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        ' The base call runs first so the framework's own handling of every property change still
        ' takes place.
        MyBase.OnPropertyChanged(e)

        If (e.Property Is DataViewSourceProperty) Then
            ' Setting the source back to Nothing takes no action here, so the earlier bindings
            ' stay in place.
            If Not e.NewValue Is Nothing Then

                'Get the dataviewsource and set the datatable
                Dim viewSource As DataViewSource = CType(e.NewValue, DataViewSource)
                ' Copies names that may have been set before this source existed.
                viewSource.DataSetRef = _dataSetName
                viewSource.DataTableRef = _dataTableName

                'Set the datacontext so that binding view for the data grid can be looked up
                Dim DataContextBinding As New Binding("DataContext")
                DataContextBinding.Source = Me
                ' The source's DataContext now follows this control's, so changing the control's
                ' DataContext updates the source as well.
                viewSource.SetBinding(DataContextProperty, DataContextBinding)

                Dim dataViewBinding As New Binding("DataView")
                dataViewBinding.Source = viewSource
                ' The items are bound to the source's DataView property rather than to its current
                ' value, so replacing the view refreshes the list.
                ComboBox.SetBinding(ItemsControl.ItemsSourceProperty, dataViewBinding)

                ' Applies filter properties that were set before the source was attached. A
                ' source without a view yet has nothing to filter.
                If viewSource.DataView IsNot Nothing Then UpdateDataFilter()
            End If
        End If

        ' Either filter property changing rebuilds the whole filter, e.g. setting the column and
        ' then the value runs UpdateDataFilter twice, and the second run leaves the final pair.
        If (e.Property Is DataFilterColumnNameProperty) Then
            UpdateDataFilter()
        End If

        If (e.Property Is DataFilterValueProperty) Then
            UpdateDataFilter()
        End If
    End Sub

#End Region

#Region " Utility Methods "

    ''' <summary>
    ''' Keeps at most one filter on the view. It does nothing while there is no source; filter
    ''' properties set earlier are applied when a source with a view is attached.
    ''' </summary>
    Private Sub UpdateDataFilter()

        If (DataViewSource Is Nothing) Then
            Return
        End If

        Dim ColumnName As String = DataFilterColumnName
        ' A Nothing value becomes "", so a column set with no value still adds a filter, comparing
        ' that column against the empty string.
        Dim FilterValue As String = If(DataFilterValue, String.Empty)

        ' Clearing before adding keeps at most one filter, and an empty column name leaves the
        ' view with no filter at all.
        DataViewSource.DataView.Filters.Clear()

        If Not String.IsNullOrEmpty(ColumnName) Then
            Dim DataFilter As New DataFilter
            DataFilter.ColumnName = ColumnName
            DataFilter.Value = FilterValue
            DataViewSource.DataView.Filters.Add(DataFilter)
        End If

    End Sub

#End Region

#Region " Constructor "

    ''' <summary>
    ''' InitializeComponent creates the named ComboBox that DataColumnName and the data bindings
    ''' use, so it must run before either.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
    End Sub

#End Region

#Region " Edit Table "

    Private Sub EditTableCommand_CanExecute(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)

        ' CanExecute stays at its default False unless the service exists and accepts this
        ' set/table pair; Handled is set only in that case, so otherwise the query keeps routing
        ' to other handlers.
        If (Not EditorService Is Nothing AndAlso EditorService.CanLaunchEditor(DataSetName, DataTableName)) Then
            e.CanExecute = True
            e.Handled = True
        End If

    End Sub

    Private Sub EditTableCommand_Executed(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        ' The CanExecute gate above is what keeps this call from running while EditorService is
        ' Nothing.
        EditorService.LaunchEditor(DataSetName, DataTableName)
    End Sub

#End Region

End Class
