' Shows CAD components in a WPF data grid whose columns depend on the current mode and on an XSLT
' run over the loaded profile document, and keeps that grid's selection in step with a bound
' selection collection in both directions. A DataContext change rebuilds every column: fixed
' leading columns for two known mode ids, then columns built from XAML the stylesheet emits, then
' the saved layout. Column order, width and visibility are stored as XML in the application
' settings, keyed by profile file name and mode, and are saved on reorder, show and hide. Sorting
' is done here rather than by the grid, by reordering the bound Components collection with a
' ComponentComparer.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Threading
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports QuaneniaSoftware.Windows.Controls
Imports SolbeLia.Cad
Imports SolbeLia.Cad.Proxies
Imports SolbeLia.ObveVik.Resources
Imports SolbeLia.ObveVik.Mode
Imports SolbeLia.Data
Imports SolbeLia.Interfaces
Imports SolbeLia.Library.Xml
Imports SolbeLia.Library.Settings
Imports SolbeLia.Wpf
Imports System.Windows.Controls
Imports <xmlns:dm="http://www.solbelia.com/Schemas/ObveVik/DocumentManagerColumns.2009.0.0.xsd">


Partial Public Class DocumentTree

#Region " Fields "

    ''' <summary>
    ''' XSLT loaded once by the constructor and reused by every UpdateColumns call, with ModeId
    ''' passed in as a stylesheet parameter.
    ''' </summary>
    Private _styleSheet As IXPathNavigable
    ''' <summary>
    ''' Starts as an empty collection, so DefaultColumns returns Nothing only if a caller assigns
    ''' Nothing.
    ''' </summary>
    Private _defaultColumns As New DataGridColumnCollection
    ''' <summary>
    ''' Chooses the fixed leading columns in UpdateColumns, is passed to the stylesheet, and, with
    ''' the profile file name, keys the saved column layout. It has to be set before the DataContext
    ''' arrives, because columns are built only on a DataContext change.
    ''' </summary>
    Private _modeId As String
#End Region

#Region " Constructor "

    ''' <summary>
    ''' The bindings set here have no Source, so they resolve against the DataContext, which the
    ''' rest of the class expects to be a ResourceContainer.
    ''' </summary>
    Public Sub New()

        InitializeComponent()

        ' SelectedItem is two-way, so picking an item here writes it back to
        ' Controller.SelectedComponent and the reverse.
        Dim binding As New Binding("Controller.SelectedComponent")
        binding.Mode = BindingMode.TwoWay
        SetBinding(SelectedItemProperty, binding)
        Dim be As BindingExpression = GetBindingExpression(SelectedItemProperty)

        ' Selections takes the controller's collection instance; OnPropertyChanged moves the
        ' CollectionChanged subscription whenever this instance changes.
        binding = New Binding("Controller.SelectedComponents")
        SetBinding(SelectionsProperty, binding)

        ' Indexer path that looks up the RootComponents key in the DataContext's Resources; once
        ' it resolves, OnPropertyChanged sees ComponentsProperty change.
        binding = New Binding("Resources[RootComponents]")
        SetBinding(DocumentTree.ComponentsProperty, binding)
        be = GetBindingExpression(DocumentTree.ComponentsProperty)

        ' Loaded before any DataContext can arrive, because UpdateColumns passes this stylesheet
        ' to the transform.
        _styleSheet = XmlProcessor.GetXmlDocumentFromResource(GetType(ObveVik.DocumentManagerMode).Assembly, "DocumentManagerMode.xslt")

        ' Called after InitializeComponent, since the named DataGrid field is assigned only there.
        AddHandlers()

    End Sub

#End Region

#Region " SortBinding property "

    ''' <summary>
    ''' Attached to a column, it gives the Binding that DataGrid_Sorting sorts by, taking precedence
    ''' over the column's SortMemberPath.
    ''' </summary>
    Public Shared ReadOnly SortBindingProperty As DependencyProperty = _
    DependencyProperty.RegisterAttached("SortBinding", GetType(Binding), _
    GetType(DocumentTree), New FrameworkPropertyMetadata())

    Public Shared Function GetSortBinding(ByVal element As DependencyObject) As Binding

        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If

        Return CType(element.GetValue(DocumentTree.SortBindingProperty), Binding)

    End Function

    Public Shared Sub SetSortBinding(ByVal element As DependencyObject, ByVal value As Binding)

        If element Is Nothing Then
            Throw New ArgumentNullException("element")
        End If

        element.SetValue(DocumentTree.SortBindingProperty, value)

    End Sub

#End Region

#Region " ResourceContainer property "

    ''' <summary>
    ''' Converts DataContext to ResourceContainer through late-bound conversion; it is Nothing until
    ''' a DataContext is set, and a DataContext of another type throws InvalidCastException here.
    ''' </summary>
    Public ReadOnly Property ResourceContainer As ResourceContainer
        Get
            Return DataContext
        End Get
    End Property

#End Region

#Region " Components property "

    ''' <summary>
    ''' Filled only through the constructor's binding; DataGrid_Sorting sorts this collection in
    ''' place.
    ''' </summary>
    Public Shared ReadOnly ComponentsProperty As DependencyProperty = _
        DependencyProperty.Register("Components", GetType(Cad.ComponentCollection), GetType(DocumentTree), New FrameworkPropertyMetadata())

    Public ReadOnly Property Components As Cad.ComponentCollection
        Get
            Return GetValue(ComponentsProperty)
        End Get
    End Property

#End Region

#Region " SelectedItem property "

    Public Shared ReadOnly SelectedItemProperty As DependencyProperty = _
        DependencyProperty.Register("SelectedItem", GetType(Object), GetType(DocumentTree), New FrameworkPropertyMetadata())

    Public Property SelectedItem As Object
        Get
            Return GetValue(SelectedItemProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(SelectedItemProperty, value)
        End Set
    End Property

#End Region

#Region " Selections property "

    ''' <summary>
    ''' Holds the selection list shared with the controller; items added to or removed from it are
    ''' mirrored into the grid by Selections_CollectionChanged.
    ''' </summary>
    Public Shared ReadOnly SelectionsProperty As DependencyProperty = _
        DependencyProperty.Register("Selections", GetType(SelectionCollection), GetType(DocumentTree), New FrameworkPropertyMetadata())

    Public ReadOnly Property Selections As SelectionCollection
        Get
            Return GetValue(DocumentTree.SelectionsProperty)
        End Get
    End Property

#End Region

#Region " DefaultColumns property "

    Public Property DefaultColumns As DataGridColumnCollection
        Get
            Return _defaultColumns
        End Get
        Set(value As DataGridColumnCollection)
            _defaultColumns = value
        End Set
    End Property

#End Region

#Region " ModeId property "

    Public Property ModeId As String
        Get
            Return _modeId
        End Get
        Set(value As String)
            _modeId = value
        End Set
    End Property

#End Region

#Region " Grid Columns "

    ''' <summary>
    ''' Rebuilds every column from scratch. With no ResourceContainer the grid is left with no
    ''' columns. For example, CopyMode gets five fixed columns (check box, type image, Name, New
    ''' DirectoryName, New Filename) and EditPropertiesInTableMode gets three (type image, Name,
    ''' Configuration); any other ModeId gets only the stylesheet columns. The saved layout is
    ''' applied last.
    ''' </summary>
    Private Sub UpdateColumns()

        Trace.WriteLine("Updating grid columns...")
        DataGrid.Columns.Clear()

        If ResourceContainer IsNot Nothing Then

            If (ModeId = "SolbeLia.ObveVik.CopyMode") Then

                ' The check-box column is fixed-width and read-only, and its whole look comes from
                ' the CopyCheckBoxColumnTemplate resource.
                Dim cbDataGridColumn As New DataGridTemplateColumn
                cbDataGridColumn.CanUserResize = False
                cbDataGridColumn.IsReadOnly = True

                ' FindResource throws when the key is missing; TryCast only turns a resource of
                ' the wrong type into Nothing.
                Dim cblDataTemplate As DataTemplate = TryCast(FindResource("CopyCheckBoxColumnTemplate"), DataTemplate)
                cbDataGridColumn.CellTemplate = cblDataTemplate
                DataGrid.Columns.Add(cbDataGridColumn)

                Dim imageColumn As New DataGridTemplateColumn
                ' DataGrid_Sorting builds its sort Binding from this path when the header is
                ' clicked.
                imageColumn.SortMemberPath = "ReferencedDocument.Type"
                imageColumn.CanUserResize = False

                Dim imageDataTemplate As DataTemplate = TryCast(FindResource("CopyDocumentTypeTemplate"), DataTemplate)
                imageColumn.CellTemplate = imageDataTemplate
                DataGrid.Columns.Add(imageColumn)


                Dim textColumn As New DataGridTemplateColumn
                textColumn.Header = "Name"

                Dim headerTemplate As DataTemplate = TryCast(FindResource("HeaderTemplate"), DataTemplate)
                textColumn.HeaderTemplate = headerTemplate

                textColumn.IsReadOnly = True
                textColumn.CanUserSort = True
                textColumn.SortMemberPath = "Name"

                Dim imageTemplate As DataTemplate = TryCast(FindResource("CopyNameTemplate"), DataTemplate)
                textColumn.CellTemplate = imageTemplate
                DataGrid.Columns.Add(textColumn)


                ' Unlike the Name column, the two copy-target columns are editable text columns
                ' whose Binding comes ready-made from the DirectoryNameBinding and FileNameBinding
                ' resources.
                Dim newDirectoryNameColumn As New DataGridTextColumn
                newDirectoryNameColumn.Header = "New DirectoryName"

                Dim newDirectorHeaderTemplate As DataTemplate = TryCast(FindResource("HeaderTemplate"), DataTemplate)
                newDirectoryNameColumn.HeaderTemplate = newDirectorHeaderTemplate

                newDirectoryNameColumn.SortMemberPath = "Data.CopyModelStructureProcessor.ProposedNewDirectoryName"
                newDirectoryNameColumn.IsReadOnly = False
                newDirectoryNameColumn.CanUserSort = True

                Dim newDirectoryBinding As Binding = TryCast(FindResource("DirectoryNameBinding"), Binding)
                newDirectoryNameColumn.Binding = newDirectoryBinding


                DataGrid.Columns.Add(newDirectoryNameColumn)


                Dim newFileColumn As New DataGridTextColumn
                newFileColumn.Header = "New Filename"

                Dim newFileHeaderTemplate As DataTemplate = TryCast(FindResource("HeaderTemplate"), DataTemplate)
                newFileColumn.HeaderTemplate = newFileHeaderTemplate

                newFileColumn.SortMemberPath = "Data.(processor:CopyModelStructureProcessor.ProposedNewFileName)"
                newFileColumn.IsReadOnly = False
                newFileColumn.CanUserSort = True

                Dim newFileBinding As Binding = TryCast(FindResource("FileNameBinding"), Binding)
                newFileColumn.Binding = newFileBinding

                DataGrid.Columns.Add(newFileColumn)

            ElseIf ModeId = "SolbeLia.ObveVik.EditPropertiesInTableMode" Then

                ' Same type and Name columns as in copy mode, without the check-box and
                ' target-name columns, followed by a read-only Configuration column.
                Dim imageColumn As New DataGridTemplateColumn
                imageColumn.SortMemberPath = "ReferencedDocument.Type"
                imageColumn.CanUserResize = False

                Dim imageDataTemplate As DataTemplate = TryCast(FindResource("CopyDocumentTypeTemplate"), DataTemplate)
                imageColumn.CellTemplate = imageDataTemplate
                DataGrid.Columns.Add(imageColumn)


                Dim textColumn As New DataGridTemplateColumn
                textColumn.Header = "Name"

                Dim headerTemplate As DataTemplate = TryCast(FindResource("HeaderTemplate"), DataTemplate)
                textColumn.HeaderTemplate = headerTemplate

                textColumn.IsReadOnly = True
                textColumn.CanUserSort = True
                textColumn.SortMemberPath = "Name"

                Dim imageTemplate As DataTemplate = TryCast(FindResource("CopyNameTemplate"), DataTemplate)
                textColumn.CellTemplate = imageTemplate
                DataGrid.Columns.Add(textColumn)

                Dim configColumn As New DataGridTextColumn
                configColumn.Header = "Configuration"

                Dim headerTemplate1 As DataTemplate = TryCast(FindResource("HeaderTemplate"), DataTemplate)
                configColumn.HeaderTemplate = headerTemplate1

                configColumn.IsReadOnly = True
                configColumn.CanUserSort = True
                configColumn.SortMemberPath = "ReferencedConfiguration.Name"

                ' The display binding and the sort path are the same property, so the column sorts
                ' by exactly the text it shows.
                Dim nameBinding As New Binding("ReferencedConfiguration.Name")

                configColumn.Binding = nameBinding
                DataGrid.Columns.Add(configColumn)

            End If

            ' Profile must be a VersionedXmlDocument, or CType throws; its root is turned into a
            ' navigable source for the transform.
            Dim sourceDocument As IXPathNavigable = CType(ResourceContainer.Profile, VersionedXmlDocument).Document.Root.ToXPathNavigable

            Dim args As New XsltArgumentList()
            ' An empty namespace URI lets a top-level xsl:param named ModeId receive the value, so
            ' one stylesheet can emit different columns for each mode.
            args.AddParam("ModeId", "", ModeId)

            Dim transformedXmlDocumentAsXPathNavigable As IXPathNavigable = XmlProcessor.TransformXml(sourceDocument, _styleSheet, args)

            ' The transform result is read as an XmlDocument and reparsed as an XElement; each
            ' child of its root is one column definition in XAML.
            Dim sourceElement As XElement = XElement.Parse(CType(transformedXmlDocumentAsXPathNavigable, System.Xml.XmlDocument).OuterXml)

            ' A definition that fails before a column object exists yields Nothing and is skipped;
            ' one that fails after that is still added, carrying whatever settings were made
            ' before the failure.
            For Each e As XElement In sourceElement.Elements

                Dim column As DataGridColumn = CreateColumn(e)
                If column IsNot Nothing Then
                    DataGrid.Columns.Add(column)
                End If

            Next

            ' Run only after all columns exist, because it matches saved entries to columns by id
            ' and limits DisplayIndex by the column count.
            RestoreColumnSettings()

        End If

    End Sub


    ''' <summary>
    ''' Builds a column from its XAML element, gives the shared DataSets dictionary to any
    ''' ComboBoxColumn data views, and wraps the element in a ColumnHeader so GetId can later read
    ''' its Id. Every exception is traced rather than rethrown.
    ''' </summary>
    Private Function CreateColumn(ByVal sourceElement As XElement) As DataGridColumn

        Dim dataGridColumn As DataGridColumn = Nothing

        Try
            ' Declares the standard XAML namespace under the prefix x so markup that uses x:
            ' attributes parses; the element is changed in place and stays the ColumnHeader's
            ' source.
            sourceElement.Add(New XAttribute(XNamespace.Xmlns + "x", "http://schemas.microsoft.com/winfx/2006/xaml"))
            ' If the factory returns something that is not a DataGridColumn, this is Nothing; the
            ' Header assignment below then throws, and the catch makes the function return
            ' Nothing.
            dataGridColumn = TryCast(SolbeLia.Wpf.UIElementFactory.CreateUIElement(sourceElement.ToXPathNavigable), DataGridColumn)
            Dim comboBoxColumn As ComboBoxColumn = TryCast(dataGridColumn, ComboBoxColumn)
            Dim dvs As SolbeLia.Data.DataView

            If comboBoxColumn IsNot Nothing Then

                If comboBoxColumn.ItemsSource IsNot Nothing Then
                    ' ItemsSource must be a SolbeLia.Data.DataView here; any other type throws and
                    ' is caught below.
                    dvs = CType(comboBoxColumn.ItemsSource, SolbeLia.Data.DataView)
                    dvs.DataSets = CType(ResourceContainer.Resources("DataSets"), DataSetDictionary)
                End If

                If comboBoxColumn.HeaderTemplate IsNot Nothing Then

                    ' A header template may bring its own DataViewSource under the key DataView;
                    ' it receives the same DataSets dictionary as the cells.
                    If comboBoxColumn.HeaderTemplate.Resources.Contains("DataView") Then

                        Dim dataViewSource As SolbeLia.Data.DataViewSource = CType(comboBoxColumn.HeaderTemplate.Resources("DataView"), SolbeLia.Data.DataViewSource)

                        dataViewSource.DataSets = CType(ResourceContainer.Resources("DataSets"), DataSetDictionary)

                    End If

                End If
            End If

            ' Taken from this control's own Resources rather than through FindResource, so a
            ' missing key gives Nothing instead of an exception.
            Dim headerTemplate As DataTemplate = CType(Resources("HeaderTemplate"), DataTemplate)
            dataGridColumn.Header = New ColumnHeader(sourceElement, CType(ResourceContainer.Resources("SelectedItemProxy"), SelectedItemProxy))

            ' A header template defined in the generated markup is kept; this control's template
            ' is only the fallback.
            If dataGridColumn.HeaderTemplate Is Nothing Then
                dataGridColumn.HeaderTemplate = headerTemplate
            End If


        Catch ex As Exception

            Trace.WriteLine(String.Format("Exception occured when trying to create datagrid column from element {0}: {1}", sourceElement.Name, ex.Message))

        End Try

        Return dataGridColumn

    End Function

#End Region

#Region " Handlers: Add / Remove "

    ''' <summary>
    ''' Only the grid's SelectionChanged handler is attached or detached here; the two sync handlers
    ''' use this pair so that their own edits are not copied back.
    ''' </summary>
    Private Sub AddHandlers()

        AddHandler DataGrid.SelectionChanged, AddressOf DataGrid_SelectionsChanged

    End Sub
    Private Sub RemoveHandlers()

        RemoveHandler DataGrid.SelectionChanged, AddressOf DataGrid_SelectionsChanged
    End Sub

#End Region

#Region " DataGrid Handlers "

    ''' <summary>
    ''' Copies grid selection changes into Selections. The OriginalSource test ignores
    ''' SelectionChanged events that bubble up from selectors inside cells, such as combo boxes.
    ''' Every added or removed item must be a Cad.Component, or the cast throws and the exception is
    ''' rethrown.
    ''' </summary>
    Private Sub DataGrid_SelectionsChanged(ByVal sender As Object, _
        ByVal e As System.Windows.Controls.SelectionChangedEventArgs)

        If e.OriginalSource IsNot DataGrid Then Return

        Try
            RemoveHandlers()

            If e.AddedItems IsNot Nothing Then
                For Each component As Cad.Component In e.AddedItems
                    Trace.WriteLine(String.Format("***Adding selection {0}***", component.Title))
                    ' The Contains checks keep Selections free of duplicates and make removing an
                    ' absent item a no-op.
                    If Not Me.Selections.Contains(component) Then
                        Me.Selections.Add(component)
                    End If
                Next
            End If

            If e.RemovedItems IsNot Nothing Then
                For Each component As Cad.Component In e.RemovedItems
                    Trace.WriteLine(String.Format("***Removing selection {0}***", component.Title))
                    If Me.Selections.Contains(component) Then
                        Me.Selections.Remove(component)
                    End If
                Next
            End If
        Catch ex As Exception
            Throw
        Finally
            ' Reattaches the handler even when an exception escapes, so the grid does not stop
            ' reporting selection changes after one failure.
            AddHandlers()
        End Try
        e.Handled = True

    End Sub

    ''' <summary>
    ''' Copies changes in Selections into the grid's SelectedItems. A Reset carries no NewItems or
    ''' OldItems, so clearing the collection changes nothing in the grid.
    ''' </summary>
    Private Sub Selections_CollectionChanged(ByVal sender As Object, _
        ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)

        Trace.WriteLine("Selected components changed...")

        Try
            ' Detached so that adding to SelectedItems does not raise DataGrid_SelectionsChanged
            ' and write into the collection that is raising this event.
            RemoveHandlers()

            If (e.NewItems IsNot Nothing) Then
                For Each c As Cad.Component In e.NewItems

                    If Not DataGrid.SelectedItems.Contains(c) Then
                        DataGrid.SelectedItems.Add(c)
                    End If

                Next
            End If

            If (e.OldItems IsNot Nothing) Then
                For Each c As Cad.Component In e.OldItems

                    If DataGrid.SelectedItems.Contains(c) Then
                        DataGrid.SelectedItems.Remove(c)
                    End If

                Next
            End If

        Catch ex As Exception
            Throw
        Finally
            AddHandlers()
        End Try

    End Sub

    ''' <summary>
    ''' The base call runs first so normal dependency-property processing is not skipped.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        ' The subscription follows the collection instance: the new one is subscribed and the old
        ' one released, so a replaced collection stops driving the grid.
        If e.Property Is SelectionsProperty Then
            If e.NewValue IsNot Nothing Then
                AddHandler CType(e.NewValue, SelectionCollection).CollectionChanged, AddressOf Selections_CollectionChanged
            End If

            If e.OldValue IsNot Nothing Then
                RemoveHandler CType(e.OldValue, SelectionCollection).CollectionChanged, AddressOf Selections_CollectionChanged
            End If

        End If

        If e.Property Is ComponentsProperty Then

            ' Routed through the Dispatcher at Normal priority.
            Dispatcher.Invoke(DispatcherPriority.Normal, New Action(AddressOf UpdateDataSource))

        End If

        If e.Property Is DataContextProperty Then

            ' A new DataContext is when ResourceContainer, its Profile and the application
            ' settings become reachable, so columns are rebuilt here using the current ModeId.
            UpdateColumns()

            If e.NewValue IsNot Nothing Then
            End If
            If e.OldValue IsNot Nothing Then
            End If

        End If
    End Sub

    Private Sub UpdateDataSource()

    End Sub

#End Region

#Region " Select Component "

    Private Sub SetSelectedComponent(ByVal component As Cad.Component)

    End Sub

#End Region

#Region " TreeListView Handlers "

    ''' <summary>
    ''' Finds the item container of a component that may sit at any depth. If the component has no
    ''' container of its own, it climbs ParentComponent until an ancestor does, then recurses into
    ''' that ancestor's container when it is an ItemsControl. For example, with C under B under A
    ''' and only A at the top level: C and B fail, A succeeds, the search recurses into A's
    ''' container, finds B and then C. It returns Nothing if no ancestor has a container.
    ''' </summary>
    Private Shared Function GetContainerForComponent( _
    ByVal container As System.Windows.Controls.ItemsControl, _
    ByVal component As Cad.Component) _
    As DependencyObject


        ' First try the simplest approach.
        Dim current As Cad.Component = component
        Dim result As DependencyObject = _
            container.ItemContainerGenerator.ContainerFromItem(current)

        ' Now walk up the hierarchy of the objects until a 
        ' container can be found.
        While Not (Not result Is Nothing Or current Is Nothing)

            current = current.ParentComponent

            If Not current Is Nothing Then
                result = container.ItemContainerGenerator.ContainerFromItem(current)
            End If

        End While

        ' If this is too basic as well, run a more
        ' sophisticated recursive approach.
        If Not result Is Nothing AndAlso Not current Is component Then

            container = TryCast(result, System.Windows.Controls.ItemsControl)

            If Not container Is Nothing Then

                result = GetContainerForComponent(container, component)

            End If

        End If

        Return result

    End Function

    Private Sub TreeListView_SelectedItemChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Object))

    End Sub

    ''' <summary>
    ''' Only traces the key and system key; it neither handles nor changes the event.
    ''' </summary>
    Private Sub DataGrid_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)

        Trace.WriteLine(String.Format("DataGrid handled KeyDown Event (Key = {0}, SystemKey = {1})", e.Key, e.SystemKey))

    End Sub

    ''' <summary>
    ''' Moves to the next component in depth-first order and focuses the cell that uses the same
    ''' template as the control that raised the event. Going up, it remembers the ContentTemplate of
    ''' the last ContentPresenter it passes before the GridViewRowPresenter, which is the cell
    ''' template holding the control.
    ''' </summary>
    Private Sub ActivateNextRow(ByVal eventSource As System.Windows.Controls.Control)

        Dim control As System.Windows.Controls.Control = eventSource

        Dim component As Cad.Component = CType(control.DataContext, Cad.Component)

        Dim current As DependencyObject = control
        Dim dataTemplate As DataTemplate = Nothing

        ' Exact type tests, so a class derived from GridViewRowPresenter does not stop the climb.
        While Not (current Is Nothing OrElse current.GetType Is GetType(System.Windows.Controls.GridViewRowPresenter))

            current = VisualTreeHelper.GetParent(current)
            If current Is Nothing Then Exit While

            If current.GetType Is GetType(System.Windows.Controls.ContentPresenter) Then
                dataTemplate = CType(current, System.Windows.Controls.ContentPresenter).ContentTemplate
            End If

            Trace.WriteLine(current.GetType.Name)
        End While

        If Not component Is Nothing Then

            ' Depth-first successor: the first child if there is one, otherwise the next sibling,
            ' otherwise the parent. For example, a leaf at index 0 of three siblings moves to
            ' index 1, and a leaf at index 2 moves to its parent. A leaf must have a
            ' ParentComponent, or the IndexOf call throws.
            Dim nextComponent As Cad.Component = Nothing

            If component.ChildComponents.Count > 0 Then
                nextComponent = component.ChildComponents(0)
            Else
                Dim index As Integer = component.ParentComponent.ChildComponents.IndexOf(component)
                If index < component.ParentComponent.ChildComponents.Count - 1 Then
                    nextComponent = component.ParentComponent.ChildComponents(index + 1)
                Else
                    nextComponent = component.ParentComponent
                End If
            End If
            Me.SetSelectedComponent(nextComponent)
        End If

        'If parent is nothing, then there is no further code that we need to call...
        '...just return
        If current IsNot Nothing Then

            'get gridviewitem
            While current.GetType IsNot GetType(System.Windows.Controls.GridViewRowPresenter)
                current = VisualTreeHelper.GetChild(current, 0)
            End While

            If current.GetType Is GetType(System.Windows.Controls.GridViewRowPresenter) Then
                Dim grvip As System.Windows.Controls.GridViewRowPresenter = CType(current, System.Windows.Controls.GridViewRowPresenter)

                For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(grvip) - 1
                    Dim control2 As DependencyObject = VisualTreeHelper.GetChild(grvip, i)
                    Dim conpres As System.Windows.Controls.ContentPresenter = TryCast(control2, System.Windows.Controls.ContentPresenter)
                    If conpres IsNot Nothing Then
                        ' The template is compared by reference, which picks the cell in the same
                        ' column as the original control; its first visual child must be a
                        ' Control, or the cast throws.
                        If conpres.ContentTemplate Is dataTemplate Then
                            If VisualTreeHelper.GetChildrenCount(conpres) > 0 Then
                                CType(VisualTreeHelper.GetChild(conpres, 0), System.Windows.Controls.Control).Focus()
                            End If
                        End If
                    End If
                Next

            End If

        End If

    End Sub

    ''' <summary>
    ''' Takes over sorting from the grid. Each click moves through the directions: unsorted to
    ''' Ascending, Ascending to Descending, Descending back to unsorted, which sorts by RowNumber
    ''' ascending and restores the original order. Handled is always set, so the grid's own sort
    ''' never runs, even for columns without a SortMemberPath.
    ''' </summary>
    Private Sub DataGrid_Sorting(ByVal sender As Object, ByVal e As DataGridSortingEventArgs)

        If Not String.IsNullOrEmpty(e.Column.SortMemberPath) Then

            Dim sortDirection As ListSortDirection?
            sortDirection = CType(Nothing, ListSortDirection?)

            ' A SortBinding attached to the column takes precedence; otherwise the sort binding is
            ' built from SortMemberPath.
            Dim sortBinding As Binding = GetSortBinding(e.Column)

            If sortBinding Is Nothing Then
                sortBinding = New Binding(e.Column.SortMemberPath)
            End If

            If e.Column.SortDirection.HasValue Then
                Select Case e.Column.SortDirection.Value
                    Case ListSortDirection.Ascending
                        sortDirection = ListSortDirection.Descending
                End Select
            Else
                sortDirection = ListSortDirection.Ascending
            End If

            e.Column.SortDirection = sortDirection

            Dim componentComparer As ComponentComparer

            If sortDirection.HasValue Then

                componentComparer = New ComponentComparer(sortBinding, sortDirection.Value, ComponentComparerSortMode.Default)
            Else
                componentComparer = New ComponentComparer(New Binding("RowNumber"), ListSortDirection.Ascending, ComponentComparerSortMode.Default)
            End If

            ' Reorders the bound Components collection itself, not a view over it.
            Components.Sort(componentComparer)

        End If

        e.Handled = True

    End Sub

    ''' <summary>
    ''' The parameter must be a DataGridColumn, as CanShowColumn checks; the column is made visible,
    ''' taken out of HiddenColumns, and the layout is saved.
    ''' </summary>
    Private Sub ShowColumn(ByVal sender As System.Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)

        Trace.WriteLine("Showing column")
        Dim column As DataGridColumn = CType(e.Parameter, DataGridColumn)
        column.Visibility = System.Windows.Visibility.Visible
        If HiddenColumns.Contains(column) Then
            HiddenColumns.Remove(column)
        End If

        SaveColumnSettings()

    End Sub

    Private Sub CanShowColumn(ByVal sender As System.Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)

        ' IsAssignableFrom also accepts subclasses of DataGridColumn; for any other parameter
        ' CanExecute keeps its default, while Handled is always set.
        If e.Parameter IsNot Nothing AndAlso GetType(DataGridColumn).IsAssignableFrom(e.Parameter.GetType) Then
            e.CanExecute = True
        End If
        e.Handled = True

    End Sub

    ''' <summary>
    ''' The parameter must be an XElement, as CanHideColumn checks; only a column whose Header is
    ''' that same instance is hidden. The layout is saved even when no column matches.
    ''' </summary>
    Private Sub HideColumn(ByVal sender As System.Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)

        Trace.WriteLine("Hiding column")

        Dim element As XElement = CType(e.Parameter, XElement)

        Dim columnsMatchingElement = From dc As DataGridColumn In DataGrid.Columns _
                                     Where ReferenceEquals(dc.Header, element) _
                                     Select dc

        If columnsMatchingElement.Count > 0 Then

            columnsMatchingElement.First.Visibility = System.Windows.Visibility.Hidden
            HiddenColumns.Add(columnsMatchingElement.First)

        End If

        SaveColumnSettings()
    End Sub

    Private Sub CanHideColumn(ByVal sender As System.Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        ' An exact type test, unlike CanShowColumn, so only a parameter whose runtime type is
        ' XElement enables the command.
        If e.Parameter IsNot Nothing AndAlso e.Parameter.GetType Is GetType(XElement) Then
            e.CanExecute = True
        End If
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Reads the whole settings tree, finds or creates the Columns element for the current profile
    ''' file name and mode, then writes DisplayIndex, Visibility and ActualWidth into one Column
    ''' element per column id. The whole tree is written back at the end, so entries for other
    ''' profiles and modes are kept.
    ''' </summary>
    Private Sub SaveColumnSettings()

        Dim column As DataGridColumn
        Trace.WriteLine("Saving column settings...")

        Dim columnElement As XElement = ColumnData

        Dim profileName As String = CType(ResourceContainer.Profile, SolbeLia.Library.Xml.VersionedXmlDocument).FileName

        Dim existingColumnsElement = From e As XElement In columnElement.<dm:Columns> _
                                     Where e.@ProfileName = profileName And e.@ModeName = _modeId _
                                     Select e

        ' Used only when no matching element exists; it is added to the tree before the loop fills
        ' it, so the writes below end up in the saved data.
        Dim columnsElement As XElement = <dm:Columns ProfileName=<%= profileName %> ModeName=<%= _modeId %>/>

        If existingColumnsElement.Count > 0 Then
            columnsElement = existingColumnsElement.First
        Else
            columnElement.Add(columnsElement)
        End If

        'get existing column elements...
        For Each column In DataGrid.Columns

            'Currently saving the column information is based on the header names..
            'It is assumed that each column header element has a unique 'Id' value.
            If (column.Header IsNot Nothing) Then

                'get the id of the current column...
                Dim id As String = GetId(column.Header)

                ' Headers without an id are not saved; string headers such as Name or New Filename
                ' use their text as the id.
                If id IsNot Nothing Then

                    Dim existingColumnElementsMatchingId = From e As XElement In columnsElement.<dm:Column> _
                                                        Where e.@Id.Equals(id) _
                                                        Select e

                    Dim columnElement2 As XElement = <dm:Column Id=<%= id %>/>

                    If existingColumnElementsMatchingId.Count > 0 Then
                        columnElement2 = existingColumnElementsMatchingId.First
                    Else
                        columnsElement.Add(columnElement2)
                    End If

                    With column
                        ' Found or newly added, the element already sits in the tree, so these
                        ' attribute writes update it in place.
                        columnElement2.@Index = CType(.DisplayIndex, String)
                        columnElement2.@Visibility = CType(.Visibility, String)
                        columnElement2.@Width = CType(.ActualWidth, String)
                    End With

                End If

            End If

        Next

        ' Writing through the ColumnData setter serializes the tree into the application setting.
        ColumnData = columnElement

    End Sub

    ''' <summary>
    ''' Applies the saved entry for the current profile file name and mode, matching columns by id.
    ''' </summary>
    Private Sub RestoreColumnSettings()

        Trace.WriteLine("Restoring column settings...")
        Dim columnElement As XElement = ColumnData

        Dim profileName As String = CType(ResourceContainer.Profile, SolbeLia.Library.Xml.VersionedXmlDocument).FileName


        Dim existingColumnsElement = From e As XElement In columnElement.<dm:Columns> _
                                     Where e.@ProfileName = profileName And e.@ModeName = _modeId _
                                     Select e

        If existingColumnsElement.Count > 0 Then

            For Each temp As XElement In existingColumnsElement.First.<dm:Column>

                Dim index As Integer

                ' Restore applies only to columns whose Header's runtime type is exactly XElement or
                ' ColumnHeader. Columns with string headers are saved but never restored.
                Dim columnsWithId = From column As DataGridColumn In DataGrid.Columns _
                                    Where column.Header IsNot Nothing AndAlso (column.Header.GetType.Equals(GetType(XElement)) OrElse column.Header.GetType.Equals(GetType(ColumnHeader))) AndAlso _
                                    GetId(column.Header) = temp.@Id _
                                    Select column

                If columnsWithId.Count > 0 Then

                    Dim dc As DataGridColumn = columnsWithId.First

                    ' TryParse sets index to 0 when the text does not parse, so a malformed Index
                    ' moves the column to the first position; an index at or above the column
                    ' count, such as 7 with five columns, is ignored.
                    Integer.TryParse(temp.@Index, index)
                    If index < DataGrid.Columns.Count Then
                        columnsWithId.First.DisplayIndex = index
                    End If

                    Dim width As String = temp.@Width
                    Dim width2 As Double = dc.ActualWidth
                    ' The width is set only when the saved text parses, and then becomes a fixed
                    ' pixel width; width2 is overwritten by TryParse either way.
                    If Double.TryParse(width, width2) Then
                        dc.Width = New DataGridLength(width2)
                    End If

                    If Not String.IsNullOrEmpty(temp.@Visibility) Then

                        ' Enum.Parse throws on a value that is neither a Visibility name nor a
                        ' number, and nothing here catches it.
                        dc.Visibility = CType([Enum].Parse(GetType(System.Windows.Visibility), temp.@Visibility), System.Windows.Visibility)

                        If dc.Visibility = System.Windows.Visibility.Hidden Then
                            HiddenColumns.Add(dc)
                        End If

                    End If

                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Headers of any type other than XElement, ColumnHeader or String give Nothing. A string
    ''' header serves as its own id; a ColumnHeader gives the Id of its source element.
    ''' </summary>
    Private Function GetId(ByVal header As Object) As String

        ' Exact type tests, so a subclass of ColumnHeader gives Nothing; header must not be
        ' Nothing, because GetType is called on it.
        GetId = Nothing

        If header.GetType Is GetType(XElement) Then
            Dim de As XElement = CType(header, XElement)
            GetId = de.@Id
        End If

        If header.GetType Is GetType(ColumnHeader) Then
            GetId = CType(header, ColumnHeader).SourceElement.@Id
        End If

        If header.GetType Is GetType(String) Then
            GetId = CType(header, String)
        End If

    End Function

    ''' <summary>
    ''' Reordering is saved at once, so the order is kept even if the grid is never closed normally.
    ''' </summary>
    Private Sub DataGrid_ColumnReordered(ByVal sender As Object, ByVal e As DataGridColumnEventArgs)

        SaveColumnSettings()
    End Sub

#End Region

#Region " Column Settings "

    ''' <summary>
    ''' Reads and writes the column-layout XML held in the Columns setting of the
    ''' DocumentManagerMode section. An empty or unparseable value gives a fresh DocumentManager
    ''' root, so corrupt saved data is replaced on the next save.
    ''' </summary>
    Private Property ColumnData As System.Xml.Linq.XElement
        Get

            Dim emptyData As XElement = <dm:DocumentManager/>

            Dim columnElement As XElement = emptyData

            Dim appSettings As SettingResource = CType(ResourceContainer.Resources("ApplicationSettings"), SettingResource)
            Dim columns As String = appSettings.Sections("DocumentManagerMode").Settings("Columns").Value

            If Not String.IsNullOrEmpty(columns) Then

                Try
                    columnElement = XElement.Parse(columns)
                Catch ex As Exception
                    Trace.WriteLine("Column data seems to be corrupt")
                End Try

            End If

            Return columnElement

        End Get
        Set(ByVal value As System.Xml.Linq.XElement)

            ' Assigning Nothing stores an empty string, which the getter treats as no saved data.
            Dim columns As String = String.Empty

            If value IsNot Nothing Then
                XmlProcessor.RemoveNamespaceDeclarations(value)

                columns = value.ToString

            End If

            Dim appSettings As SettingResource = CType(ResourceContainer.Resources("ApplicationSettings"), SettingResource)
            appSettings.Sections("DocumentManagerMode").Settings("Columns").Value = columns

        End Set
    End Property
    ''' <summary>
    ''' Looked up on every access in this control's own Resources; a missing HiddenColumns key gives
    ''' Nothing, and the Add and Remove calls would then throw.
    ''' </summary>
    Protected ReadOnly Property HiddenColumns As DataGridColumnCollection
        Get
            Return CType(Resources("HiddenColumns"), DataGridColumnCollection)
        End Get
    End Property

#End Region

End Class
