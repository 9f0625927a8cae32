' Edits the selected mode element of a profile: which parameter definitions and script action
' definitions it references, plus its settings. The constructor binds SelectedItem to the
' SelectedItem of the DataContext, so each selection change reaches OnPropertyChanged, which calls
' UpdateParameters. That method rebuilds the Parameters, ScriptActions and Settings dependency
' properties from the profile document held by the editor. It clears all three when there is no
' editor, no selection, or a selected element with a different name. The collections edit the XML
' in place, so ticking an entry adds or removes reference elements inside the selected element.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Data

Imports System.Xml.Linq


Imports System.ComponentModel
Imports System.Drawing

Imports SolbeLia.Library.Settings
Imports SolbeLia.Cad

Partial Public Class CopyModePropertiesControl

#Region " Dependency Properties (Public) "

    Public Shared ReadOnly SettingsEditorProperty As DependencyProperty = _
                           DependencyProperty.Register( _
                           "SettingsEditor", _
                           GetType(UIElement), _
                           GetType(CopyModePropertiesControl), _
                           New FrameworkPropertyMetadata(Nothing))

    Public Shared ReadOnly SettingsProperty As DependencyProperty = _
                           DependencyProperty.Register( _
                           "Settings", _
                           GetType(SettingResource), _
                           GetType(CopyModePropertiesControl), _
                           New FrameworkPropertyMetadata(Nothing))

    ''' <summary>
    ''' Mirrors the DataContext's selected element through the binding set up in the constructor,
    ''' and its changes drive UpdateParameters.
    ''' </summary>
    Public Shared ReadOnly SelectedItemProperty As DependencyProperty = _
                           DependencyProperty.Register( _
                           "SelectedItem", _
                           GetType(XElement), _
                           GetType(CopyModePropertiesControl), _
                           New FrameworkPropertyMetadata(Nothing))

    ''' <summary>
    ''' Checkable list of every parameter definition in the profile, with each entry linked to the
    ''' Parameters child of the selected element.
    ''' </summary>
    Public Shared ReadOnly ParametersProperty As DependencyProperty = _
                           DependencyProperty.Register( _
                           "Parameters", _
                           GetType(DefinitionReferenceHax0rCollection), _
                           GetType(CopyModePropertiesControl), _
                           New FrameworkPropertyMetadata(Nothing))

    Public Shared ReadOnly ScriptActionsProperty As DependencyProperty = _
                           DependencyProperty.Register( _
                           "ScriptActions", _
                           GetType(DefinitionReferenceHax0rCollection), _
                           GetType(CopyModePropertiesControl), _
                           New FrameworkPropertyMetadata(Nothing))

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Initializes a new instance of the <see cref="CopyModePropertiesControl"/>
    ''' class.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        InitializeComponent()

        ' The path starts at this control's own DataContext, so the binding re-evaluates when the
        ' DataContext is replaced. It also re-evaluates when the DataContext's SelectedItem
        ' changes, provided that object raises change notification.
        Dim selectedItemBinding As Binding
        selectedItemBinding = New Binding("DataContext.SelectedItem")
        selectedItemBinding.Source = Me
        SetBinding(SelectedItemProperty, selectedItemBinding)

    End Sub

#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Gets or sets a wpf user interface to edit the 
    ''' current settings.
    ''' </summary>
    Public Property SettingsEditor() As UIElement
        Get
            Return GetValue(SettingsEditorProperty)
        End Get
        Set(ByVal Value As UIElement)
            SetValue(SettingsEditorProperty, Value)
        End Set
    End Property

    Public ReadOnly Property Settings() As SettingResource
        Get
            Return GetValue(SettingsProperty)
        End Get
    End Property

    Public ReadOnly Property SelectedItem() As XElement
        Get
            Return GetValue(SelectedItemProperty)
        End Get
    End Property

    Public ReadOnly Property Editor() As ProfileEditor
        Get
            ' Returns Nothing when the DataContext is not a ProfileEditor, and UpdateParameters
            ' treats that the same as having nothing selected.
            Return TryCast(DataContext, ProfileEditor)
        End Get
    End Property

    Public ReadOnly Property Parameters() As DefinitionReferenceHax0rCollection
        Get
            Return GetValue(ParametersProperty)
        End Get
    End Property

    Public ReadOnly Property ScriptActions() As DefinitionReferenceHax0rCollection
        Get
            Return GetValue(ScriptActionsProperty)
        End Get
    End Property

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Definitions are collected from the whole profile document with Descendants, so definitions
    ''' at any depth are offered. References are stored under the selected element's own Parameters
    ''' and ScriptActions children.
    ''' </summary>
    Private Sub UpdateParameters()

        Dim parameterName As XName
        Dim parameterNamespace As XNamespace

        parameterNamespace = _
                XNamespace.Get( _
                "http://www.solbelia.com/Schemas/Cad/ParameterDefinition.1.1.0.xsd")

        parameterName = parameterNamespace.GetName("ParameterDefinition")

        Dim parameterRefName As XName

        parameterRefName = parameterNamespace.GetName("Parameters")

        Dim scriptActionName As XName
        Dim scriptActionNamespace As XNamespace

        scriptActionNamespace = _
            XNamespace.Get( _
                   "http://www.solbelia.com/Schemas/Scripting/ScriptHost.1.1.0.xsd")

        scriptActionName = _
            scriptActionNamespace.GetName("ScriptActionDefinition")

        Dim scriptActionRefName As XName

        scriptActionRefName = _
            scriptActionNamespace.GetName("ScriptActions")

        Dim settingsNamespace As XNamespace
        Dim settingResourceName As XName

        settingsNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/Settings.1.1.0.xsd")
        settingResourceName = settingsNamespace.GetName("SettingResource")

        ' The element must be named DocumentManagerMode. Any other selection, or a DataContext
        ' that is not a ProfileEditor, falls through to clearing all three properties.
        If Editor IsNot Nothing AndAlso Me.SelectedItem IsNot Nothing AndAlso _
            Me.SelectedItem.Name.LocalName.Equals("DocumentManagerMode") Then

            ' First requires the selected element to already contain a Parameters child in the
            ' parameter namespace, otherwise it throws InvalidOperationException; the
            ' ScriptActions child below has the same requirement.
            SetValue( _
                ParametersProperty, _
                New ParameterDefinitionHax0rCollection( _
                    Editor.Profile.Document.Root.Descendants(parameterName), _
                    Me.SelectedItem.Elements(parameterRefName).First))

            SetValue( _
                ScriptActionsProperty, _
                New ScriptActionDefinitionHax0rCollection( _
                    Editor.Profile.Document.Root.Descendants(scriptActionName), _
                    Me.SelectedItem.Elements(scriptActionRefName).First))

            ' Settings are read from the editor's SelectedItem, which the binding keeps equal to
            ' this control's SelectedItem; indexing with (0) picks the first SettingResource
            ' child.
            SetValue( _
                    SettingsProperty, _
                     New SettingResource( _
                         Editor.SelectedItem.Elements(settingResourceName)(0)))
        Else
            ' Clearing drops the previous collections, so the UI no longer edits the old element.
            SetValue(ParametersProperty, Nothing)
            SetValue(ScriptActionsProperty, Nothing)
            SetValue(SettingsProperty, Nothing)
        End If

    End Sub

#End Region

#Region " Protected Methods "

    ''' <summary>
    ''' Called when a dependency property value has changed.
    ''' </summary>
    ''' <param name="e">The event argument data.</param>
    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)

        MyBase.OnPropertyChanged(e)

        ' Only a change of SelectedItem rebuilds the lists. The other dependency properties set
        ' inside UpdateParameters also raise this method but skip the call, so there is no
        ' recursion.
        If e.Property Is SelectedItemProperty Then

            UpdateParameters()

        End If

    End Sub

#End Region

End Class
