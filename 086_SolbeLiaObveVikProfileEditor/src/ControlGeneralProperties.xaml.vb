' A WPF user control that edits the ParameterRef attribute on the ContextMenu child of the profile
' XML element that its DataContext has selected. The constructor binds SelectedItem to
' DataContext.SelectedItem. Each later change is caught in OnPropertyChanged, which sets the panel
' visibility, rebuilds the Parameters choice list from the editor's parameter definitions, and
' rebinds ContextMenuParameterRef to the first ContextMenu element. The parameter list is filled
' only when the DataContext is a ProfileEditor; otherwise Parameters is Nothing.
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Xml.Linq

Imports <xmlns:prf="http://www.solbelia.com/Schemas/ObveVik/Profile.5.10.0.xsd">
Imports <xmlns:pd="http://www.solbelia.com/Schemas/Cad/ParameterDefinition.1.1.0.xsd">

Partial Public Class ContextMenuParameterControl
    Inherits UserControl

    Public Sub New()
        Me.InitializeComponent()
        ' With Source set to Me, the path is resolved on the control itself, so the value follows
        ' both DataContext changes and SelectedItem changes inside the DataContext.
        Dim selectedItemBinding As New Binding("DataContext.SelectedItem")
        selectedItemBinding.Source = Me
        ' SelectedItem has no setter, so this binding is what feeds it.
        Me.SetBinding(SelectedItemProperty, selectedItemBinding)
    End Sub

    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        ' The override sees every dependency property change, so the work is limited to
        ' SelectedItem changes.
        If e.Property Is SelectedItemProperty Then
            UpdateContextMenuVisibility()
            UpdateParameters()
            If Me.SelectedItem IsNot Nothing AndAlso Me.SelectedItem.<prf:ContextMenu>.Count > 0 Then
                'bind the parameter ref to the ParameterRef attribute of the ContextMenu definition
                Dim parameterRefBinding As New Binding("Attribute[ParameterRef].Value")
                ' With TwoWay mode and the PropertyChanged trigger, each new
                ' ContextMenuParameterRef value is written straight into the XML attribute rather
                ' than waiting for a focus change.
                parameterRefBinding.Mode = BindingMode.TwoWay
                parameterRefBinding.UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged
                ' Only the first ContextMenu child is edited; any further ones are ignored.
                parameterRefBinding.Source = Me.SelectedItem.<prf:ContextMenu>.ElementAtOrDefault(0)
                Me.SetBinding(ContextMenuParameterRefProperty, parameterRefBinding)
            Else
                ' Clearing the binding stops the property from tracking and writing to the
                ' previous element's attribute.
                BindingOperations.ClearBinding(Me, ContextMenuParameterRefProperty)
            End If
        End If
    End Sub

#Region " Properties "

#Region " Selected Item "

    ''' <summary>
    ''' Identifies the dependency property.
    ''' </summary>
    Public Shared ReadOnly SelectedItemProperty As DependencyProperty = _
        DependencyProperty.Register("SelectedItem", GetType(XElement), GetType(ContextMenuParameterControl), _
        New FrameworkPropertyMetadata(Nothing))
    ''' <summary>
    ''' Gets the selected item.
    ''' </summary>
    Public ReadOnly Property SelectedItem As XElement
        Get
            ' GetValue returns Object; the XElement conversion relies on VB implicit narrowing.
            Return GetValue(SelectedItemProperty)
        End Get
    End Property

    Public ReadOnly Property Editor As ProfileEditor
        Get
            ' TryCast gives Nothing for any other DataContext type, which UpdateParameters treats
            ' as having no editor.
            Return TryCast(Me.DataContext, ProfileEditor)
        End Get
    End Property

#End Region

#Region " Context Menu "

    ''' <summary>
    ''' Runs on each selection change and applies the same ContextMenu test that OnPropertyChanged
    ''' uses for binding.
    ''' </summary>
    Private Sub UpdateContextMenuVisibility()
        'if the currently selected element has a ContextMenu definition,
        'then the user is allowed to assign a context menu parameter in this control.
        If Me.SelectedItem IsNot Nothing AndAlso Me.SelectedItem.<prf:ContextMenu>.Count > 0 Then
            Me.ContextMenuPropertiesVisibility = Visibility.Visible
        Else
            'If the currently selected element has no ContextMenu definition, then
            'collapse the panel that manages ContextMenu parameter ref attribute.
            Me.ContextMenuPropertiesVisibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Collapsed until a selected item with a ContextMenu arrives.
    ''' </summary>
    Public Shared ReadOnly ContextMenuPropertiesVisibilityProperty As DependencyProperty = _
    DependencyProperty.Register("ContextMenuPropertiesVisibility", GetType(Visibility), _
    GetType(ContextMenuParameterControl), New FrameworkPropertyMetadata(Visibility.Collapsed))
    Public Property ContextMenuPropertiesVisibility As Visibility
        Get
            Return GetValue(ContextMenuPropertiesVisibilityProperty)
        End Get
        Set(value As Visibility)
            SetValue(ContextMenuPropertiesVisibilityProperty, value)
        End Set
    End Property

#End Region

#Region " Parameters "

    ''' <summary>
    ''' Read-only from outside; only UpdateParameters assigns it, through SetValue.
    ''' </summary>
    Public Shared ReadOnly ParametersProperty As DependencyProperty = _
       DependencyProperty.Register("Parameters", GetType(IEnumerable), GetType(ContextMenuParameterControl), _
       New FrameworkPropertyMetadata(Nothing))
    Public ReadOnly Property Parameters As IEnumerable
        Get
            Return Me.GetValue(ParametersProperty)
        End Get
    End Property

#End Region

#Region " ContextMenuParameterRef "

    ''' <summary>
    ''' Holds the selected parameter Id and mirrors the ContextMenu ParameterRef attribute while the
    ''' binding is set.
    ''' </summary>
    Public Shared ReadOnly ContextMenuParameterRefProperty As DependencyProperty = _
        DependencyProperty.Register("ContextMenuParameterRef", GetType(String), GetType(ContextMenuParameterControl), _
        New FrameworkPropertyMetadata(Nothing))
    Public Property ContextMenuParameterRef As String
        Get
            Return GetValue(ContextMenuParameterRefProperty)
        End Get
        Set(value As String)
            SetValue(ContextMenuParameterRefProperty, value)
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Rebuilds the choice list on every selection change from the editor's current Profile, so
    ''' newly added definitions appear on the next selection.
    ''' </summary>
    Private Sub UpdateParameters()
        If Me.Editor Is Nothing Then
            Me.SetValue(ParametersProperty, Nothing)
        Else
            ' The descendants axis finds ParameterDefinition elements at any depth; only List and
            ' HierarchicalList types are kept, each projected to an anonymous object with Name and
            ' Id.
            Dim parameters = _
             Me.Editor.Profile.ParameterDefinitions...<pd:ParameterDefinition>.Where(Function(e) e.@ParameterType = "List" Or e.@ParameterType = "HierarchicalList").Select(Function(e) New With {.Name = e.@Name, .Id = e.@Id}).ToList
            'add the none option
            parameters.Insert(0, New With {.Name = String.Empty, .Id = String.Empty})
            ' Both anonymous types declare Name and Id in the same order, so they are one type and
            ' the blank entry fits the list at index 0; for example, two matching definitions give
            ' three entries.
            Me.SetValue(ParametersProperty, parameters)
        End If
    End Sub


#End Region

End Class
