' Shows, beside the profile tree, a property editor for the selected XML element and fills the
' ribbon with commands built from the available component processors. On load the window opens the
' start-up profile or a new one, registers each processor's settings interface in the window
' resources and expands the tree. Editors are found in those resources by a key ending in
' "Properties". When the shared editor reports a new Profile, the tree expands its modes again and
' scrolls back to the top.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Editor = SolbeLia.ObveVik.ProfileEditor.Controls

Imports ProfileLibrary = SolbeLia.ObveVik.Profiles
Imports System.Xml.Linq

Imports SolbeLia.Cad
Imports CoreLibrary = SolbeLia.Cad

''' <summary>
''' Interaction logic for MainWindow.xaml
''' </summary>
Partial Public Class MainWindow
    Inherits QuaneniaSoftware.Windows.Controls.Ribbon.RibbonWindow

    ''' <summary>
    ''' WithEvents, so Editor_PropertyChanged only fires once this field holds the application's
    ''' editor; the Editor getter and Window_Loaded both assign it.
    ''' </summary>
    Private WithEvents _editor As ProfileEditor = Nothing

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The profile editor request.
    ''' </summary>
    ''' <remarks>
    ''' Provides convenient access to the profile editor.
    ''' </remarks>
    Friend ReadOnly Property Editor As ProfileEditor
        Get
            ' Reading the property also rebinds the WithEvents field to the shared editor from the
            ' application resources.
            _editor = CType(My.Application.Resources("Editor"), ProfileEditor)
            Return _editor
        End Get
    End Property


    Private Sub TreeView_SelectedItemChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Object))
        ' Tree items must be XElement or Nothing; any other item type makes this cast throw.
        Dim xe As XElement = CType(e.NewValue, XElement)

        ' The editor panel is rebuilt before the selection is passed to the shared editor.
        UpdateEditor(xe)
        Editor.SelectedItem = xe
    End Sub

    Private Sub Editor_PropertyChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles _editor.PropertyChanged
        If e.PropertyName.Equals("Profile") Then
            Me.TreeView.ExpandModes()
            SetScrollViewerToTop()
        End If

    End Sub

    Private Sub SetScrollViewerToTop()
        ' Exits quietly when no element named "ProfileTreeView" is found inside the tree control,
        ' such as before its template is applied.
        Dim profileTreeView As System.Windows.Controls.TreeView = TryCast(SolbeLia.Wpf.ElementFinder.GetFrameworkElementByName(Me.TreeView, "ProfileTreeView"), System.Windows.Controls.TreeView)

        If profileTreeView Is Nothing Then Exit Sub
        ' Relies on the tree's template having a Border as its first visual child and a
        ' ScrollViewer inside it; any other layout skips the scroll.
        Dim treeBorder As Border = TryCast(VisualTreeHelper.GetChild(profileTreeView, 0), Border)
        If treeBorder IsNot Nothing Then
            Dim treeScrollViewer As ScrollViewer = TryCast(VisualTreeHelper.GetChild(treeBorder, 0), ScrollViewer)
            If treeScrollViewer IsNot Nothing Then treeScrollViewer.ScrollToTop()
        End If
    End Sub

    Private Sub UpdateEditor(ByVal selectedElement As XElement)
        Dim existingEditor As FrameworkElement = Me.CurrentEditor
        Me.CurrentEditor = Nothing

        Dim newEditor As FrameworkElement = CreateEditorFor(selectedElement)

        If newEditor IsNot Nothing Then
            With newEditor
                .HorizontalAlignment = System.Windows.HorizontalAlignment.Stretch
                .VerticalAlignment = System.Windows.VerticalAlignment.Stretch
            End With

        End If

        ' Nothing when no resource matches, which leaves the properties panel empty.
        Me.CurrentEditor = newEditor

    End Sub
    'Gets or sets the currently active editor.
    Public Property CurrentEditor As FrameworkElement
        Get
            ' The cast throws if the scroll viewer's content is set to something that is not a
            ' FrameworkElement.
            Return CType(PropertiesScrollViewer.Content, FrameworkElement)
        End Get
        Set(value As FrameworkElement)
            PropertiesScrollViewer.Content = value
        End Set
    End Property

    Private Function CreateEditorFor(ByVal element As XElement) As FrameworkElement
        Dim propertiesEditor As FrameworkElement = Nothing
        If element IsNot Nothing Then
            Dim resourceKey As String = String.Empty
            ' An element named "ComponentProcessor" maps to the key
            ' "ComponentProcessorProperties". DocumentManagerMode uses its Id attribute
            ' plus "Properties" instead, and the Id must be present.
            Select Case element.Name.LocalName
                Case "DocumentManagerMode"
                    ' A mode with Id "Pdm" maps to "PdmProperties"; a missing Id attribute throws
                    ' here.
                    resourceKey = String.Format("{0}Properties", element.Attribute("Id").Value)
                Case Else
                    resourceKey = String.Format("{0}Properties", element.Name.LocalName)
            End Select

            ' A missing key leaves propertiesEditor as Nothing instead of throwing.
            If Me.Resources.Contains(resourceKey) Then propertiesEditor = CType(Me.Resources(resourceKey), FrameworkElement)
            Dim p As ComponentProcessorPropertiesControl = TryCast(propertiesEditor, ComponentProcessorPropertiesControl)
            If p IsNot Nothing Then
                ' Processor elements must carry a ClassName attribute; its value plus "Properties"
                ' selects the settings interface placed inside the processor editor.
                Dim ps As UIElement = CType(Me.Resources(String.Format("{0}Properties", element.Attribute("ClassName").Value)), UIElement)
                p.SettingsEditor = ps
            End If
        End If
        Return propertiesEditor
    End Function

    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Falls back to a new profile when no path was given or the file does not exist.
        If Not String.IsNullOrEmpty(My.Application.ProfileToLoadOnStartUp) AndAlso System.IO.File.Exists(My.Application.ProfileToLoadOnStartUp) Then
            My.Application.Editor.OpenProfile(My.Application.ProfileToLoadOnStartUp)
        Else
            'Initialize with default Profile
            My.Application.Editor.CreateNewProfile()
        End If
        ' If the Commands resource is missing or of another type, neither the processor commands
        ' nor their settings interfaces are registered.
        Dim ribbonCommands As CommandGroupCollection = TryCast(Me.Resources("Commands"), CommandGroupCollection)
        If ribbonCommands IsNot Nothing Then
            ribbonCommands.Add(CreateComponentProcessorCommands())
        End If

        ' Set here so the Profile change handler is wired even if the Editor property was never
        ' read.
        _editor = CType(My.Application.Resources("Editor"), ProfileEditor)

        TreeView.ExpandModes()
        SetScrollViewerToTop()
    End Sub

    Private Function CreateComponentProcessorCommands() As CommandGroup

        Dim componentProcessorsCommandGroup As New CommandGroup
        componentProcessorsCommandGroup.Title = "Component Processors"
        Dim processors As ComponentProcessorCollection = ComponentProcessorFactory.ComponentProcessors

        If processors IsNot Nothing AndAlso processors.Count > 0 Then
            For Each cp In processors
                ' Processors without a ClassName get neither a command nor a settings interface.
                If cp.ClassName IsNot Nothing Then
                    'Create XmlElement for this processor
                    Dim command As New ComponentProcessorCommand
                    command.Key = cp.ClassName

                    command.Title = cp.Name
                    command.ToolTip = cp.ToolTip
                    command.Processor = cp
                    componentProcessorsCommandGroup.Commands.Add(command)

                    'Add user interface to the window resource
                    Dim settingsEditor = cp.CreateUserInterface
                    ' ResourceDictionary.Add rejects duplicate keys, so two processors of the same
                    ' type would make this throw.
                    Me.Resources.Add(cp.GetType.FullName & "Properties", settingsEditor)
                End If
            Next
        End If
        Return componentProcessorsCommandGroup

    End Function

    Private Function CreateModeCommands() As CommandGroup
        Dim modeCommandsGroup As New CommandGroup
        modeCommandsGroup.Title = "Modes"
        ' Builds the Modes group; each mode's interface is registered under Id plus "Properties",
        ' the key CreateEditorFor uses for DocumentManagerMode elements.
        Dim modes As ObveVik.ModeCollection = ObveVik.ModeFactory.GetAvailableModes
        If modes IsNot Nothing AndAlso modes.Count > 0 Then
            For Each mode In modes
                Dim modeElement As XElement = mode.ToXml
                If modeElement IsNot Nothing Then
                    Dim command As New CreateXmlElementCommand
                    command.Title = mode.Name
                    command.ToolTip = mode.Description
                    command.Element = modeElement

                    modeCommandsGroup.Commands.Add(command)

                End If
                ' The settings interface is registered even when the mode produced no XML element
                ' and so got no command.
                Dim userInterface As New DocumentManagerModePropertiesControl
                userInterface.SettingsEditor = mode.CreateSettingsUserInterface
                Me.Resources.Add(mode.Id & "Properties", userInterface)



            Next

        End If
        Return modeCommandsGroup

    End Function


    Private Sub ProfileTabControl_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        ' The compile button is usable only while the script tab is selected.
        If Me.ScriptTab.IsSelected Then
            Me.CompileScriptButton.IsEnabled = True
        Else
            Me.CompileScriptButton.IsEnabled = False
        End If

    End Sub
End Class
