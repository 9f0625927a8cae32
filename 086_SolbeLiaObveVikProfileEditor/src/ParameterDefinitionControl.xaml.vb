Imports System.ComponentModel
Imports System.Linq
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Markup
Imports System.Xml.Linq

''' <summary>
''' Represents the control for defining parameters.
''' </summary>
Partial Public Class ParameterDefinitionEditor

    ''' <summary>
    ''' Creates a new instance of the ParameterDefinitionEditor class.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' The path is resolved from this control's own DataContext, so it follows the editor's
        ' selection. TwoWay with PropertyChanged writes a newly picked type straight into the
        ' ParameterType attribute. When the attribute is missing the path cannot resolve and the
        ' binding supplies no value.
        Dim pathBinding As Binding = New Binding("DataContext.SelectedItem.Attribute[ParameterType].Value")
        pathBinding.Source = Me
        pathBinding.Mode = BindingMode.TwoWay
        pathBinding.UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged
        SetBinding(SelectedParameterTypeProperty, pathBinding)
        ' SelectedItem is bound the same way; its changes drive the link and column refresh in
        ' OnPropertyChanged.
        pathBinding = New Binding("DataContext.SelectedItem")
        pathBinding.Source = Me
        pathBinding.Mode = BindingMode.TwoWay
        pathBinding.UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged
        SetBinding(SelectedItemProperty, pathBinding)
    End Sub

    ''' <summary>
    ''' Gets the instance of the <see cref="ProfileEditor" /> that owns this control.
    ''' </summary>
    Public ReadOnly Property Editor As ProfileEditor
        Get
            Return TryCast(Me.DataContext, ProfileEditor)
        End Get
    End Property

    ''' <summary>
    ''' Gets the instance of the <see cref="XElement" /> that represents the selected model
    ''' feature.
    ''' </summary>
    Public ReadOnly Property SelectedItem As XElement
        Get
            Return CType(GetValue(SelectedItemProperty), XElement)
        End Get
    End Property

    ''' <summary>
    ''' Identifies the <see cref="SelectedItemProperty" /> dependency property.
    ''' </summary>
    Public Shared ReadOnly SelectedItemProperty As DependencyProperty = _
        DependencyProperty.Register("SelectedItem", GetType(XElement), _
            GetType(ParameterDefinitionEditor), _
            New FrameworkPropertyMetadata(Nothing))

    ''' <summary>
    ''' Gets a list of schema defined parameter types.
    ''' </summary>
    Public ReadOnly Property ParameterTypes As IEnumerable
        Get
            Return New String() {"Input", "List", "HierarchicalList", "Toggle", "ParameterLink"}
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the currently selected parameter type.
    ''' </summary>
    ''' <remarks>This value is always synchronized with the value of the ParameterType
    '''  attribute on the SelectedItem element.</remarks>
    Public Property SelectedParameterType As String
        Get
            Return CType(GetValue(SelectedParameterTypeProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(SelectedParameterTypeProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Identifies the <see cref="SelectedParameterTypeProperty" /> dependency property.
    ''' </summary>
    Public Shared ReadOnly SelectedParameterTypeProperty As DependencyProperty = _
        DependencyProperty.Register("SelectedParameterType", GetType(String), _
            GetType(ParameterDefinitionEditor), _
            New FrameworkPropertyMetadata(Nothing))

    ''' <summary>
    ''' Identifies the dependency property that represents whether or not to show the
    ''' data source properties.
    ''' </summary>
    Public Shared ReadOnly EnableDataSourcePropertiesProperty As DependencyProperty = _
        DependencyProperty.Register("EnableDataSourceProperties", GetType(Visibility), _
            GetType(ParameterDefinitionEditor), _
            New FrameworkPropertyMetadata(Visibility.Collapsed))

    ''' <summary>
    ''' Identifies the dependency property that represents whether or not to show the
    ''' parameter link properties.
    ''' </summary>
    Public Shared ReadOnly EnableParameterLinkPropertiesProperty As DependencyProperty = _
        DependencyProperty.Register("EnableParameterLinkProperties", GetType(Visibility), _
            GetType(ParameterDefinitionEditor), _
            New FrameworkPropertyMetadata(Visibility.Collapsed))

    ''' <summary>
    ''' Identifies the dependency property that represents whether or not to show the
    ''' toggle properties.
    ''' </summary>
    Public Shared ReadOnly EnableTogglePropertiesProperty As DependencyProperty = _
        DependencyProperty.Register("EnableToggleProperties", GetType(Visibility), _
            GetType(ParameterDefinitionEditor), _
            New FrameworkPropertyMetadata(Visibility.Collapsed))

    ''' <summary>
    ''' Identifies the dependency property that represents whether or not to show the
    ''' hierarchical properties.
    ''' </summary>
    Public Shared ReadOnly EnableHierarchicalPropertiesProperty As DependencyProperty = _
        DependencyProperty.Register("EnableHierarchicalProperties", GetType(Visibility), _
            GetType(ParameterDefinitionEditor), _
            New FrameworkPropertyMetadata(Visibility.Collapsed))

    ''' <summary>
    ''' Gets or sets a value determining if the data source properties editor should be
    ''' shown.
    ''' </summary>
    Public ReadOnly Property EnableDataSourceProperties As Visibility
        Get
            ' Visibility is backed by a Byte, so CByte keeps the enum value before it is cast
            ' back.
            Return CType(CByte(GetValue(EnableDataSourcePropertiesProperty)), Visibility)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets a value determining if the parameter link properties editor should
    ''' be shown.
    ''' </summary>
    Public ReadOnly Property EnableParameterLinkProperties As Visibility
        Get
            Return CType(CByte(GetValue(EnableParameterLinkPropertiesProperty)), Visibility)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets a value determining if the toggle properties editor should
    ''' be shown.
    ''' </summary>
    Public ReadOnly Property EnableToggleProperties As Visibility
        Get
            Return CType(CByte(GetValue(EnableTogglePropertiesProperty)), Visibility)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets a value determining if the hierarchy properties editor should
    ''' be shown.
    ''' </summary>
    Public ReadOnly Property EnableHierarchicalProperties As Visibility
        Get
            Return CType(CByte(GetValue(EnableHierarchicalPropertiesProperty)), Visibility)
        End Get
    End Property

    ''' <summary>
    ''' Gets a set of valid parameter links, parameters that specify the TwoWay data link
    ''' located in the profile.
    ''' </summary>
    Public ReadOnly Property ParameterLinks As IEnumerable
        Get
            Return CType(GetValue(ParameterLinksProperty), IEnumerable)
        End Get
    End Property
    ''' <summary>
    ''' Identifies the <see cref="ParameterLinksProperty" /> dependency property.
    ''' </summary>
    Public Shared ReadOnly ParameterLinksProperty As DependencyProperty = _
        DependencyProperty.Register("ParameterLinks", GetType(IEnumerable), _
            GetType(ParameterDefinitionEditor), _
            New FrameworkPropertyMetadata(Nothing))

    ''' <summary>
    ''' Updates the local array of parameter links.
    ''' </summary>
    Private Sub UpdateParameterLinks()
        If Editor Is Nothing Then
            SetValue(ParameterLinksProperty, Nothing)
        Else
            ' The query is deferred, so ParameterLinkDefinitions is read each time the binding
            ' enumerates the list. A missing Name or Id attribute gives Nothing for that field.
            Dim links = From e In Editor.Profile.ParameterLinkDefinitions.Elements() _
                        Select New With {.Name = e.@Name, .Id = e.@Id}
            SetValue(ParameterLinksProperty, links)
        End If
    End Sub

    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        ' Links and columns both depend on the selection, so both are rebuilt whenever
        ' SelectedItem changes.
        If e.Property Is SelectedItemProperty Then
            UpdateParameterLinks()
            UpdateColumns()
        End If
        If e.Property Is SelectedParameterTypeProperty Then
            ' Nothing or any unlisted type matches no case, so every panel keeps its previous
            ' visibility. HierarchicalList is the only type that shows two panels: data source and
            ' hierarchical.
            Select Case CStr(e.NewValue)
                Case "List"
                    SetValue(EnableDataSourcePropertiesProperty, Visibility.Visible)
                    SetValue(EnableParameterLinkPropertiesProperty, Visibility.Collapsed)
                    SetValue(EnableTogglePropertiesProperty, Visibility.Collapsed)
                    SetValue(EnableHierarchicalPropertiesProperty, Visibility.Collapsed)
                Case "HierarchicalList"
                    SetValue(EnableDataSourcePropertiesProperty, Visibility.Visible)
                    SetValue(EnableParameterLinkPropertiesProperty, Visibility.Collapsed)
                    SetValue(EnableTogglePropertiesProperty, Visibility.Collapsed)
                    SetValue(EnableHierarchicalPropertiesProperty, Visibility.Visible)
                Case "ParameterLink"
                    SetValue(EnableDataSourcePropertiesProperty, Visibility.Collapsed)
                    SetValue(EnableParameterLinkPropertiesProperty, Visibility.Visible)
                    SetValue(EnableTogglePropertiesProperty, Visibility.Collapsed)
                    SetValue(EnableHierarchicalPropertiesProperty, Visibility.Collapsed)
                Case "Input"
                    SetValue(EnableDataSourcePropertiesProperty, Visibility.Collapsed)
                    SetValue(EnableParameterLinkPropertiesProperty, Visibility.Collapsed)
                    SetValue(EnableTogglePropertiesProperty, Visibility.Collapsed)
                    SetValue(EnableHierarchicalPropertiesProperty, Visibility.Collapsed)
                Case "Toggle"
                    SetValue(EnableDataSourcePropertiesProperty, Visibility.Collapsed)
                    SetValue(EnableParameterLinkPropertiesProperty, Visibility.Collapsed)
                    SetValue(EnableTogglePropertiesProperty, Visibility.Visible)
                    SetValue(EnableHierarchicalPropertiesProperty, Visibility.Collapsed)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Updates the columns set on the data source properties.
    ''' </summary>
    Private Sub UpdateColumns()
        Dim ns As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/Data.1.1.0.xsd")
        Dim columnName As XName = ns.GetName("Column")
        Dim newColumns As IEnumerable = Nothing
        If Editor IsNot Nothing AndAlso Editor.SelectedItem IsNot Nothing Then
            Dim selectedElement As XElement = Editor.SelectedItem
            Dim dataSetId As String = selectedElement.@DataSetRef
            Dim dataTableId As String = selectedElement.@DataTableRef
            ' Without a table reference the columns stay Nothing, which empties the column lists.
            If Not String.IsNullOrEmpty(dataTableId) Then
                ' A column belongs to the selected table only when its grandparent's Id equals
                ' DataTableRef and its great-grandparent's Id equals DataSetRef. The data must
                ' therefore keep a data set > table > container > column nesting, with Column in
                ' this namespace.
                Dim columnList = _
                    (From column In selectedElement.Document.Root.Descendants(columnName) _
                    Where column.Parent.Parent.Parent.@Id.Equals(dataSetId) And _
                        column.Parent.Parent.@Id.Equals(dataTableId) _
                    Select New With {.Name = column.@Name, .Id = column.@Id}).ToList()
                ' A blank first entry lets the user clear a column choice. ToList is needed so the
                ' entry can be inserted, and the entry fits the list because its anonymous type
                ' has the same property names and types as the query's.
                columnList.Insert(0, New With {.Name = String.Empty, .Id = String.Empty})
                newColumns = columnList
            End If
        End If
        ' The combo box texts are saved before the column list is replaced and restored
        ' afterwards, so swapping the item source does not wipe a column the user already chose or
        ' typed. Each box is checked for Nothing because this can run before the XAML has
        ' connected the named elements.
        Dim groupColumn As String = String.Empty
        Dim idColumn As String = String.Empty
        Dim parentColumn As String = String.Empty
        If GroupColumnComboBox IsNot Nothing Then
            groupColumn = GroupColumnComboBox.Text
        End If
        If IdColumnComboBox IsNot Nothing Then
            idColumn = IdColumnComboBox.Text
        End If
        If ParentColumnComboBox IsNot Nothing Then
            parentColumn = ParentColumnComboBox.Text
        End If
        SetValue(ColumnsProperty, newColumns)
        If GroupColumnComboBox IsNot Nothing Then
            GroupColumnComboBox.Text = groupColumn
        End If
        If IdColumnComboBox IsNot Nothing Then
            IdColumnComboBox.Text = idColumn
        End If
        If ParentColumnComboBox IsNot Nothing Then
            ParentColumnComboBox.Text = parentColumn
        End If
    End Sub

    Public Shared ReadOnly ColumnsProperty As DependencyProperty = _
        DependencyProperty.Register("Columns", GetType(IEnumerable), _
            GetType(ParameterDefinitionEditor), _
            New FrameworkPropertyMetadata(Nothing))

    Public ReadOnly Property Columns As IEnumerable
        Get
            Return CType(GetValue(ColumnsProperty), IEnumerable)
        End Get
    End Property

    ''' <summary>
    ''' Any change reported by the data source panel reloads the column lists while keeping the
    ''' chosen column names.
    ''' </summary>
    Private Sub ControlDataSourceProperties_Changed(ByVal sender As Object, ByVal e As System.EventArgs)
        UpdateColumns()
    End Sub
End Class

''' <summary>
''' Converts integer bitwise selection type values to bool values.
''' </summary>
''' <remarks>
''' This converter is intended for use with Integer values set as bitwise flaged values
''' to provide Boolean bindings to check box controls. Converter parameter should be 
''' an integer of the appropriate bitwise flag.
''' </remarks>
Public Class SelectionTypeConverter
    Implements IValueConverter

    ''' <summary>
    ''' The last value seen by Convert is kept so ConvertBack can change one flag and keep the
    ''' others. An instance must therefore serve only bindings to one source value, and that value
    ''' must pass through Convert before any ConvertBack. With 5 stored and parameter 4, unchecking
    ''' returns "1"; checking parameter 2 next returns "3".
    ''' </summary>
    Private _currentSelectionType As Integer = 0

#Region " IValueConverter Members "

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If value Is Nothing Then
            Return False
        End If
        'Integers come in as string
        Dim selectionType As Integer = 0
        ' The flags arrive as attribute text. A non-string or unparsable value counts as 0, so
        ' every flag reads False; a Nothing parameter also gives 0 and False.
        Integer.TryParse(TryCast(value, String), selectionType)
        _currentSelectionType = selectionType
        ' A parameter holding several bits yields True when any one of them is set.
        Dim anding As Integer = selectionType And CInt(parameter)
        'If we return true if bit is set to 1 
        If anding > 0 Then
            Return True
        Else
            'Return false if bit is set to 0
            Return False
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        'If you set value to false then turn bit to zero and change the bits of the current 
        'selectiontype - otherwise turn it to one and account for the bits of the current 
        'selectiontype
        Dim changedBit As Integer = (_currentSelectionType And Not CInt(parameter))
        'If we set value to true then set bits of changed bit
        If CBool(value) Then
            changedBit = changedBit Or CInt(parameter)
        End If
        ' The stored value is updated so the next ConvertBack on this instance starts from this
        ' result rather than from the last converted value.
        _currentSelectionType = changedBit
        'Return new selection type with bits changed
        Return _currentSelectionType.ToString()
    End Function

#End Region
End Class

''' <summary>
''' Converts the selected path selection type an parameter path into a visibility value.
''' </summary>
Public Class SelectionTypePropertiesVisibilityConverter
    Implements IValueConverter

#Region " IValueConverter Members "

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim selectedItem As XElement = TryCast(value, XElement)
        If selectedItem IsNot Nothing Then
            Dim parameterPath As XAttribute = selectedItem.Attribute("ParameterPath")
            If parameterPath IsNot Nothing Then
                ' Only an exact, case-sensitive match on the material path hides the panel. A
                ' missing attribute, any other path or a non-XElement value leaves it visible.
                If parameterPath.Value = "Material@ObveVikMaterialData" Then
                    Return Visibility.Collapsed
                End If
            End If
        End If
        Return Visibility.Visible
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' Returning DoNothing means a change in the target never reaches the source.
        Return System.Windows.Data.Binding.DoNothing
    End Function

#End Region
End Class
