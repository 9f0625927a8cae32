' Offers a pick list of parameter definitions from the editor's profile, keyed by Id, with a blank
' first entry. The constructor binds SelectedItem to the data context's SelectedItem, and each
' change to it rebuilds the list through OnPropertyChanged and UpdateParameters. ParameterType and
' ExceptParentParameter are plain properties that only take effect at the next rebuild, so set
' them before the selection changes. SelectedValue and Clear work on ItemComboBox.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports <xmlns:pd="http://www.solbelia.com/Schemas/Cad/ParameterDefinition.1.1.0.xsd">

Partial Public Class ControlDataTargetPropertiesWithoutExpander
    Inherits UserControl

    Sub New()
        InitializeComponent()
        ' The source is the control itself, so the path is resolved through whatever DataContext
        ' it currently has.
        SetBinding(SelectedItemProperty, New Binding("DataContext.SelectedItem") With {.Source = Me})
    End Sub

    Public ReadOnly Property Editor() As ProfileEditor
        Get
            Return TryCast(DataContext, ProfileEditor)
        End Get
    End Property


    ''' <summary>
    ''' Only UpdateParameters sets this, through SetValue, because the public property has no
    ''' setter.
    ''' </summary>
    Public Shared ReadOnly ParametersProperty As DependencyProperty = DependencyProperty.Register("Parameters", GetType(IEnumerable), GetType(ControlDataTargetPropertiesWithoutExpander), New FrameworkPropertyMetadata(Nothing))

    Public Shared ReadOnly SelectedItemProperty As DependencyProperty = DependencyProperty.Register("SelectedItem", GetType(XElement), GetType(ControlDataTargetPropertiesWithoutExpander), New FrameworkPropertyMetadata(Nothing))

    Public ReadOnly Property Parameters() As IEnumerable
        Get
            Return GetValue(ParametersProperty)
        End Get
    End Property

    Public ReadOnly Property SelectedItem() As XElement
        Get
            Return GetValue(SelectedItemProperty)
        End Get
    End Property

    ''' <summary>
    ''' This is a plain field, so changing it does not refresh Parameters by itself.
    ''' </summary>
    Private _parameterType As String

    Public Property ParameterType() As String
        Get
            Return _parameterType
        End Get
        Set(ByVal value As String)
            _parameterType = value
        End Set
    End Property

    Private _exceptParentParameter As Boolean = False

    Public Property ExceptParentParameter() As Boolean
        Get
            Return _exceptParentParameter
        End Get
        Set(ByVal value As Boolean)
            _exceptParentParameter = value
        End Set
    End Property

    ''' <summary>
    ''' SelectedItem is the only property that triggers a rebuild.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        If e.Property Is SelectedItemProperty Then

            UpdateParameters()

        End If
    End Sub

    Public ReadOnly Property SelectedValue()
        Get
            Return ItemComboBox.SelectedValue
        End Get
    End Property

    Public Sub Clear()
        ' Index 0 is the blank entry that UpdateParameters inserts, so this resets the pick to no
        ' parameter.
        ItemComboBox.SelectedIndex = 0
    End Sub

    Private Sub UpdateParameters()

        If Editor Is Nothing Then
            SetValue(ParametersProperty, Nothing)
        Else

            ' The double-dot axis finds ParameterDefinition elements at any depth under
            ' ParameterDefinitions.
            Dim parameterDefinitionElements = (From e In (Editor.Profile.ParameterDefinitions...<pd:ParameterDefinition>) Select e)

            Dim definitionelements = parameterDefinitionElements

            ' In VB, Nothing compares equal to "", so a ParameterType that is unset or empty
            ' leaves the list unfiltered.
            If ParameterType <> "" Then
                definitionelements = From temp1 In parameterDefinitionElements Where temp1.@ParameterType = ParameterType Select temp1
            End If

            ' Except compares XElements by reference, so only the editor's own selected element is
            ' dropped, never a look-alike.
            If ExceptParentParameter = True And Editor.SelectedItem IsNot Nothing Then
                definitionelements = definitionelements.Except(New XElement() {Editor.SelectedItem})
            End If
            ' The label joins the parent's Name and the element's Name, so a parent named A and a
            ' child named B show as "A / B". ToList runs the deferred query at this point.
            Dim parameters = (From e In definitionelements Select New With {.Name = String.Format("{0} / {1}", e.Parent.@Name, e.@Name), .Id = e.@Id}).ToList

            parameters.Insert(0, New With {.Name = String.Empty, .Id = String.Empty})

            SetValue(ParametersProperty, parameters)

        End If


    End Sub
End Class
