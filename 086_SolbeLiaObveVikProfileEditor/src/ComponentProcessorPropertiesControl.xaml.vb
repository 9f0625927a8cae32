' Shows the settings of a component processor definition element in the profile editor. When the
' control's DataContext changes to an XML element whose local name is
' ComponentProcessorDefinition, the handler does two things. It wraps the element's first
' SettingResource child as the Settings value. It also asks the processor factory for a processor
' and puts that processor's user interface into SettingsEditor. Both values are dependency
' properties, so XAML bindings to them refresh whenever the handler replaces them.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup

Imports System.Xml.Linq


Imports System.ComponentModel
Imports System.Drawing

Imports SolbeLia.Library.Settings
Imports SolbeLia.Cad

Partial Public Class ComponentProcessorPropertiesControl

#Region " Dependency Properties (Public) "

    ''' <summary>
    ''' Holds the editing UI that the component processor produces, and stays Nothing until a
    ''' matching DataContext arrives.
    ''' </summary>
    Public Shared ReadOnly SettingsEditorProperty As DependencyProperty = _
                           DependencyProperty.Register( _
                           "SettingsEditor", _
                           GetType(UIElement), _
                           GetType(ComponentProcessorPropertiesControl), _
                           New FrameworkPropertyMetadata(Nothing))

    ''' <summary>
    ''' Wraps the SettingResource child of the current definition, or is Nothing when that
    ''' definition has none; only the DataContext handler writes it.
    ''' </summary>
    Public Shared ReadOnly SettingsProperty As DependencyProperty = _
                           DependencyProperty.Register( _
                           "Settings", _
                           GetType(SettingResource), _
                           GetType(ComponentProcessorPropertiesControl), _
                           New FrameworkPropertyMetadata(Nothing))

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ComponentProcessorPropertiesControl"/>
    ''' class.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        InitializeComponent()
        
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

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Handles the DataContextChanged event of the UserControl control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.Windows.DependencyPropertyChangedEventArgs" /> instance containing the event data.</param>
    Private Sub UserControl_DataContextChanged(ByVal sender As System.Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)

        Dim settingsNamespace As XNamespace
        Dim settingResourceName As XName

        ' The settings element is matched on namespace plus local name, so a SettingResource child
        ' in any other namespace is not found.
        settingsNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/Settings.1.1.0.xsd")
        settingResourceName = settingsNamespace.GetName("SettingResource")

        ' A DataContext that is not Nothing must be an XElement, because DirectCast throws
        ' InvalidCastException otherwise. An element with any other local name leaves Settings and
        ' SettingsEditor as they were.
        If DataContext IsNot Nothing Then

            If DirectCast(DataContext, XElement).Name.LocalName = "ComponentProcessorDefinition" Then
                ' Read settings
                ' ................................................................
                If DirectCast(DataContext, XElement). _
                    Elements(settingResourceName).Count > 0 Then
                    SetValue( _
                        SettingsProperty, _
                        New SettingResource( _
                            DirectCast(DataContext, XElement). _
                        Elements(settingResourceName)(0)))
                Else
                    SetValue(SettingsProperty, Nothing)
                End If
                ' ................................................................

                ' Update the user interface
                ' ................................................................
                Dim compProc As SolbeLia.Cad.ComponentProcessor
                ' The whole definition element is passed to the factory, and the result of its
                ' CreateUserInterface is shown without changes.
                compProc = _
                    Cad.ComponentProcessorFactory.CreateProcessor( _
                                                  DirectCast(DataContext, XElement))
                ' When the factory returns Nothing, SettingsEditor is cleared.
                If compProc IsNot Nothing Then
                    SettingsEditor = compProc.CreateUserInterface()
                Else
                    SettingsEditor = Nothing
                End If
                ' ................................................................
            End If

        End If

    End Sub

#End Region

End Class
