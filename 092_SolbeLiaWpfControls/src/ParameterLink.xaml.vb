' Wraps a SolbeLia.Interfaces.ParameterLink in a WPF user control so that XAML can set and bind
' the link's data through the control's own dependency properties. The constructor binds each of
' nine link properties two-way to the matching control property, so a change on either side
' reaches the other at once. The status properties are not bound to the link. OnPropertyChanged
' turns a selection count and a context flag into the link's IsContradictory state and the
' control's IsEnabled state. A separate DataTemplateSelector picks a resource template by the
' runtime type name of each item.
Imports System.Windows
Imports System.Windows.Markup
Imports System.Windows.Controls
Imports System.Windows.Data
Imports SolbeLia.Interfaces
Imports System.Xml.Linq
Imports SolbeLia.Wpf.Helpers
Imports System.ComponentModel

''' <summary>
''' Interaction logic for ParameterLink.xaml
''' </summary> 
Partial Public Class ParameterLinkControl
    Inherits UserControl


#Region "Dependency properties (redirected to the internal link"
#Region "Target"
    ''' <summary>
    ''' Each property in this region is only storage on the control; its value reaches the link
    ''' through the matching two-way binding set up in the constructor, and the default here is what
    ''' the link sees until something sets the control. The reference properties default to an empty
    ''' string, while LinkData, Value and Header default to Nothing.
    ''' </summary>
    Public Shared ReadOnly TargetParameterRefProperty As DependencyProperty = DependencyProperty.Register("TargetParameterRef", GetType(String), GetType(ParameterLinkControl), New FrameworkPropertyMetadata(String.Empty))
    Public Property TargetParameterRef As String
        Get
            Return [GetValue](TargetParameterRefProperty)
        End Get
        Set(value As String)
            [SetValue](TargetParameterRefProperty, value)
        End Set
    End Property
#End Region

#Region "Link"


    Public Shared ReadOnly LinkDefinitionRefProperty As DependencyProperty = DependencyProperty.Register("LinkDefinitionRef", GetType(String), GetType(ParameterLinkControl), New FrameworkPropertyMetadata(String.Empty))
    Public Property LinkDefinitionRef As String
        Get
            Return [GetValue](LinkDefinitionRefProperty)
        End Get
        Set(value As String)
            [SetValue](LinkDefinitionRefProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LinkDataProperty As DependencyProperty = DependencyProperty.Register("LinkData", GetType(String), GetType(ParameterLinkControl), New FrameworkPropertyMetadata(Nothing))
    Public Property LinkData As String
        Get
            Return [GetValue](LinkDataProperty)
        End Get
        Set(value As String)
            [SetValue](LinkDataProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True, so manual editing on the link is on unless a caller turns it off.
    ''' </summary>
    Public Shared ReadOnly EnableManualEditProperty As DependencyProperty = DependencyProperty.Register("EnableManualEdit", GetType(Boolean), GetType(ParameterLinkControl), New FrameworkPropertyMetadata(True))
    Public Property EnableManualEdit As Boolean
        Get
            Return [GetValue](EnableManualEditProperty)
        End Get
        Set(value As Boolean)
            [SetValue](EnableManualEditProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Holds a whole XML element rather than a reference string, and it is handed to the link by
    ''' the binding in the constructor.
    ''' </summary>
    Public Shared ReadOnly ParameterDefinitionsProperty As DependencyProperty = DependencyProperty.Register("ParameterDefinitions", GetType(XElement), GetType(ParameterLinkControl), New FrameworkPropertyMetadata(Nothing))
    Public Property ParameterDefinitions As XElement
        Get
            Return [GetValue](ParameterDefinitionsProperty)
        End Get
        Set(value As XElement)
            [SetValue](ParameterDefinitionsProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LinkDefinitionsProperty As DependencyProperty = DependencyProperty.Register("LinkDefinitions", GetType(XElement), GetType(ParameterLinkControl), New FrameworkPropertyMetadata(Nothing))
    Public Property LinkDefinitions As XElement
        Get
            Return [GetValue](LinkDefinitionsProperty)
        End Get
        Set(value As XElement)
            [SetValue](LinkDefinitionsProperty, value)
        End Set
    End Property

    Public Shared ReadOnly HeaderProperty As DependencyProperty = DependencyProperty.Register("Header", GetType(String), GetType(ParameterLinkControl), New FrameworkPropertyMetadata(Nothing))
    Public Property Header As String
        Get
            Return [GetValue](HeaderProperty)
        End Get
        Set(value As String)
            [SetValue](HeaderProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(String), GetType(ParameterLinkControl), New FrameworkPropertyMetadata(Nothing))
    Public Property Value As String
        Get
            Return [GetValue](ValueProperty)
        End Get
        Set(value As String)
            [SetValue](ValueProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ExpressionProperty As DependencyProperty = DependencyProperty.Register("Expression", GetType(String), GetType(ParameterLinkControl), New FrameworkPropertyMetadata(String.Empty))
    Public Property Expression As String
        Get
            Return [GetValue](ExpressionProperty)
        End Get
        Set(value As String)
            [SetValue](ExpressionProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The adapter object passes through the same two-way binding, so the link and the control
    ''' always refer to the same adapter instance.
    ''' </summary>
    Public Shared ReadOnly AdapterProperty As DependencyProperty = DependencyProperty.Register("Adapter", GetType(IParameterLinkAdapter), GetType(ParameterLinkControl), New FrameworkPropertyMetadata(Nothing))
    Public Property Adapter As IParameterLinkAdapter
        Get
            Return [GetValue](AdapterProperty)
        End Get
        Set(value As IParameterLinkAdapter)
            [SetValue](AdapterProperty, value)
        End Set
    End Property
#End Region

#Region "Status properties"
    ''' <summary>
    ''' The status properties in this region are not bound to the link in the constructor. Only
    ''' SelectionCount and IsEnabledInCurrentContext drive any behaviour, through OnPropertyChanged,
    ''' and IsInvalidInThisContext only produces a trace message.
    ''' </summary>
    Public Shared ReadOnly SelectionCountProperty As DependencyProperty = DependencyProperty.Register("SelectionCount", GetType(Integer), GetType(ParameterLinkControl), New FrameworkPropertyMetadata(Nothing))
    Public Property SelectionCount As Integer
        Get
            Return [GetValue](SelectionCountProperty)
        End Get
        Set(value As Integer)
            [SetValue](SelectionCountProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsEnabledInCurrentContextProperty As DependencyProperty = DependencyProperty.Register("IsEnabledInCurrentContext", GetType(Boolean), GetType(ParameterLinkControl), New FrameworkPropertyMetadata(False))
    Public Property IsEnabledInCurrentContext As Boolean
        Get
            Return [GetValue](IsEnabledInCurrentContextProperty)
        End Get
        Set(value As Boolean)
            [SetValue](IsEnabledInCurrentContextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsConfigurationSpecificProperty As DependencyProperty = DependencyProperty.Register("IsConfigurationSpecific", GetType(Boolean), GetType(ParameterLinkControl), New FrameworkPropertyMetadata(False))
    Public Property IsConfigurationSpecific As Boolean
        Get
            Return [GetValue](IsConfigurationSpecificProperty)
        End Get
        Set(value As Boolean)
            [SetValue](IsConfigurationSpecificProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsContradictoryProperty As DependencyProperty = DependencyProperty.Register("IsContradictory", GetType(Boolean), GetType(ParameterLinkControl), New FrameworkPropertyMetadata(False))
    Public Property IsContradictory As Boolean
        Get
            Return [GetValue](IsContradictoryProperty)
        End Get
        Set(value As Boolean)
            [SetValue](IsContradictoryProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsInvalidInThisContextProperty As DependencyProperty = DependencyProperty.Register("IsInvalidInThisContext", GetType(Boolean), GetType(ParameterLinkControl), New FrameworkPropertyMetadata(False))
    Public Property IsInvalidInThisContext As Boolean
        Get
            Return [GetValue](IsInvalidInThisContextProperty)
        End Get
        Set(value As Boolean)
            [SetValue](IsInvalidInThisContextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ErrorDescriptionProperty As DependencyProperty = DependencyProperty.Register("ErrorDescription", GetType(String), GetType(ParameterLinkControl), New FrameworkPropertyMetadata(String.Empty))
    Public Property ErrorDescription As String
        Get
            Return [GetValue](ErrorDescriptionProperty)
        End Get
        Set(value As String)
            [SetValue](ErrorDescriptionProperty, value)
        End Set
    End Property

#End Region

    ''' <summary>
    ''' A single link instance is created with each control and lives as long as the control. Link
    ''' exposes that same instance, so callers can read state that only the link holds, such as
    ''' IsContradictory.
    ''' </summary>
    Private WithEvents _link As New SolbeLia.Interfaces.ParameterLink
    Public ReadOnly Property Link As SolbeLia.Interfaces.ParameterLink
        Get
            Return Me._link
        End Get
    End Property
#End Region


    ''' <summary>
    ''' The bindings must be set after InitializeComponent so that the link is wired to the
    ''' control's properties once the XAML has loaded. Each binding uses the control itself as its
    ''' source, in TwoWay mode with the PropertyChanged trigger. A value the link changes is
    ''' therefore written back to the control immediately, and one set on the control flows down to
    ''' the link.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        'Rebind properties to the underlying link
        Me._link.SetBinding(SolbeLia.Interfaces.ParameterLink.LinkDataProperty, New Binding("LinkData") With {.Source = Me, .Mode = BindingMode.TwoWay, .UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged})
        Me._link.SetBinding(SolbeLia.Interfaces.ParameterLink.LinkDefinitionsProperty, New Binding("LinkDefinitions") With {.Source = Me, .Mode = BindingMode.TwoWay, .UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged})
        Me._link.SetBinding(SolbeLia.Interfaces.ParameterLink.ParameterDefinitionsProperty, New Binding("ParameterDefinitions") With {.Source = Me, .Mode = BindingMode.TwoWay, .UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged})
        Me._link.SetBinding(SolbeLia.Interfaces.ParameterLink.LinkDefinitionRefProperty, New Binding("LinkDefinitionRef") With {.Source = Me, .Mode = BindingMode.TwoWay, .UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged})
        Me._link.SetBinding(SolbeLia.Interfaces.ParameterLink.ValueProperty, New Binding("Value") With {.Source = Me, .Mode = BindingMode.TwoWay, .UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged})
        Me._link.SetBinding(SolbeLia.Interfaces.ParameterLink.TargetParameterRefProperty, New Binding("TargetParameterRef") With {.Source = Me, .Mode = BindingMode.TwoWay, .UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged})
        Me._link.SetBinding(SolbeLia.Interfaces.ParameterLink.AdapterProperty, New Binding("Adapter") With {.Source = Me, .Mode = BindingMode.TwoWay, .UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged})
        Me._link.SetBinding(SolbeLia.Interfaces.ParameterLink.ExpressionProperty, New Binding("Expression") With {.Source = Me, .Mode = BindingMode.TwoWay, .UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged})
        Me._link.SetBinding(SolbeLia.Interfaces.ParameterLink.EnableManualEditProperty, New Binding("EnableManualEdit") With {.Source = Me, .Mode = BindingMode.TwoWay, .UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged})

    End Sub

#Region "Dependency property changed"
    ''' <summary>
    ''' Keeps three pieces of state consistent: the link's IsContradictory, the control's IsEnabled
    ''' and the context flag. For example, SelectionCount = 3 makes the link contradictory and
    ''' disables the control, and a later IsEnabledInCurrentContext = True is ignored. Setting
    ''' SelectionCount back to 1 clears the contradiction and re-enables the control, because it
    ''' copies the stored context flag, which is now True.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        ' The base handler runs first so that WPF's own property-change handling happens before
        ' the control changes IsEnabled in response.
        MyBase.OnPropertyChanged(e)

        ' The new count is treated as "several selected items" only when it is above 1. A count of
        ' 0 or 1 counts as a single, consistent selection.
        If e.Property Is SelectionCountProperty Then
            Dim selectedCount As Integer = e.NewValue

            If selectedCount > 1 Then
                Me._link.IsContradictory = True
                ' With more than one item selected, the values disagree, so the control is
                ' disabled whatever the context says.
                Me.IsEnabled = False
            Else
                Me._link.IsContradictory = False
                ' The control falls back to the stored context flag rather than to True, so a
                ' selection count that drops back to 1 cannot enable a control the context has
                ' disabled.
                Me.IsEnabled = Me.IsEnabledInCurrentContext
            End If
        End If

        ' A change in context can only enable or disable the control while the link is not
        ' contradictory, so a multi-selection keeps the control disabled until SelectionCount
        ' drops to 1 or less.
        If e.Property Is IsEnabledInCurrentContextProperty Then
            'Only enable based on the context.
            If Not Me._link.IsContradictory Then
                Me.IsEnabled = e.NewValue
            End If
        End If


        If e.Property Is ValueProperty Then

        End If

        ' Writes a trace message on every change of the flag and has no other effect on the
        ' control or the link.
        If e.Property Is IsInvalidInThisContextProperty Then
            Trace.WriteLine("IsInvalidInThisContext changed")
        End If

    End Sub

#End Region

End Class

''' <summary>
''' Chooses a template by naming convention: an item of type Foo maps to the resource key
''' "FooTemplate".
''' </summary>
Public Class ParameterLinkItemTemplateSelector
    Inherits DataTemplateSelector
    ''' <summary>
    ''' The item must not be null, because its runtime type is read, and the container must be a
    ''' FrameworkElement, because it is cast to one. The resource is searched from the container
    ''' outward through its element tree and the application resources.
    ''' </summary>
    Public Overrides Function SelectTemplate(item As Object, container As System.Windows.DependencyObject) As System.Windows.DataTemplate
        Dim template As DataTemplate = Nothing

        Dim templateLookup As String = item.GetType.Name & "Template"

        ' FindResource raises an exception when no resource has that key, so every item type shown
        ' through this selector needs a matching template resource in scope.
        template = CType(container, FrameworkElement).FindResource(templateLookup)

        Return template
    End Function
End Class
