' Defines the editor's commands and the helpers that show them. Each Command logs its own
' execution. DeleteSelectedItemCommand asks the editor to delete the selected item.
' CreateXmlElementCommand builds a profile element from its Key and drops it onto the editor's
' selection as a copy. Commands sit in observable collections inside CommandGroups, and
' CommandIconSelector asks IconFactory for an icon for each command. IsExpandedConverter keeps the
' expanded state of each bound element in one dictionary shared by all its instances, and the
' remaining types supply routed command identities, an exception dialog, and resource and settings
' access.
Imports System.Xml.Linq
Imports System.IO
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Shapes
Imports System.Globalization

''' <summary>
''' Base type for toolbar and menu entries. Title and ToolTip are plain stored values, and
''' subclasses add the behaviour by overriding Execute.
''' </summary>
Public Class Command

    Private _title As String
    Private _toolTip As String

    Public Property Title() As String
        Get
            Return _title
        End Get
        Set(ByVal value As String)
            _title = value
        End Set
    End Property

    Public Property ToolTip() As String
        Get
            Return _toolTip
        End Get
        Set(ByVal value As String)
            _toolTip = value
        End Set
    End Property

    ''' <summary>
    ''' Writes the runtime type name to the trace output, so a subclass reports its own name here.
    ''' The subclasses in this file call this first, which logs every execution before it acts.
    ''' </summary>
    Public Overridable Sub Execute(ByVal editor As ProfileEditor)
        Trace.WriteLine(String.Format("Executing command {0}", Me.GetType.Name))
    End Sub

End Class

Public Class CommandGroup

    Private _title As String

    Public Property Title() As String
        Get
            Return _title
        End Get
        Set(ByVal value As String)
            _title = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty collection, so a new group can take commands without first assigning one;
    ''' the setter replaces the whole collection instead of merging into it.
    ''' </summary>
    Private _commands As New CommandCollection

    Public Property Commands() As CommandCollection
        Get
            Return _commands
        End Get
        Set(ByVal value As CommandCollection)
            _commands = value
        End Set
    End Property

End Class

''' <summary>
''' Keeps Execute from CreateXmlElementCommand, so running it drops the element built from Key.
''' Processor is used only by IconFactory to get an icon, and it must be set before an icon is
''' requested.
''' </summary>
Public Class ComponentProcessorCommand
    Inherits CreateXmlElementCommand

    Private _processor As SolbeLia.Cad.ComponentProcessor

    Public Property Processor() As SolbeLia.Cad.ComponentProcessor
        Get
            Return _processor
        End Get
        Set(ByVal value As SolbeLia.Cad.ComponentProcessor)
            _processor = value
        End Set
    End Property

End Class

Public Class DeleteSelectedItemCommand
    Inherits Command

    ''' <summary>
    ''' The editor decides what the selection is and how it is removed; this command only forwards
    ''' the request after logging.
    ''' </summary>
    Public Overrides Sub Execute(ByVal editor As ProfileEditor)
        MyBase.Execute(editor)
        editor.DeleteSelectedItem()
    End Sub

End Class

''' <summary>
''' Describes an element to insert by its factory key. The element and an optional wrapping parent
''' are created lazily from Key and ParentKey on first access, and then cached for later reads.
''' </summary>
Public Class CreateXmlElementCommand
    Inherits Command

    Private _key As String
    Private _parentKey As String
    Private _parentElement As XElement

    Public Property Key() As String
        Get
            Return _key
        End Get
        Set(ByVal value As String)
            _key = value
        End Set
    End Property

    Public Property ParentKey() As String
        Get
            Return _parentKey
        End Get
        Set(ByVal value As String)
            _parentKey = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the parent only when no parent was assigned and ParentKey is non-empty. A non-null
    ''' parent gets this command's Element as a child, so reading this property also creates
    ''' Element.
    ''' </summary>
    Public Property ParentElement() As XElement
        Get
            If (_parentElement Is Nothing) AndAlso (Not String.IsNullOrEmpty(_parentKey)) Then
                _parentElement = ProfileElementFactory.CreateProfileElement(_parentKey)

                If _parentElement IsNot Nothing Then
                    ' Element is added once, when the parent is first built. If the factory
                    ' returns Nothing for ParentKey, the property stays Nothing and the build is
                    ' tried again on the next read.
                    _parentElement.Add(Me.Element)
                End If
            End If

            Return _parentElement
        End Get
        Set(ByVal value As XElement)
            _parentElement = value
        End Set
    End Property

    Private _element As XElement

    ''' <summary>
    ''' Created from Key the first time it is read. If the factory returns Nothing, the field stays
    ''' Nothing and later reads call the factory again.
    ''' </summary>
    Public Property Element() As XElement
        Get
            If _element Is Nothing Then
                _element = ProfileElementFactory.CreateProfileElement(_key)

            End If

            Return _element
        End Get
        Set(ByVal value As XElement)
            _element = value
        End Set
    End Property


    Public Overrides Sub Execute(ByVal editor As ProfileEditor)
        MyBase.Execute(editor)
        ' Drops Element, not ParentElement, onto the current selection with a Copy effect and no
        ' modifier keys. This reuses the editor's drag-and-drop path, so insertion rules for a
        ' target are the same as for a dragged item.
        editor.DoDrop(editor.SelectedItem, Me.Element, DragDropEffects.Copy, DragDropKeyStates.None)
    End Sub

End Class

''' <summary>
''' Named subclasses of ObservableCollection, so lists of commands and groups raise change
''' notifications for bound views and can be referenced by type.
''' </summary>
Public Class CommandCollection
    Inherits ObservableCollection(Of Command)

End Class

Public Class CommandGroupCollection
    Inherits ObservableCollection(Of CommandGroup)

End Class

''' <summary>
''' One-way converter that turns a bound Command into an icon object.
''' </summary>
Public Class CommandIconSelector
    Implements IValueConverter

    ''' <summary>
    ''' Anything that is not a Command, including Nothing, yields no icon.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim c = TryCast(value, Command)
        Dim icon As Object = Nothing

        If (c IsNot Nothing) Then
            icon = IconFactory.CreateIcon(c)
        End If

        If icon IsNot Nothing Then
            Return icon
        Else
            ' Binding.DoNothing leaves the target property unchanged, so an item with no icon
            ' keeps its current or fallback value instead of being set to null.
            Return Binding.DoNothing
        End If
    End Function

    ''' <summary>
    ''' Icons are never converted back to commands, so the binding source is not updated.
    ''' </summary>
    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack

        Return Binding.DoNothing
    End Function

End Class

''' <summary>
''' Shared routed command objects with no name or input gestures. Their object identity is what
''' command bindings and command sources match on.
''' </summary>
Public Class EditorCommands

    Public Shared ReadOnly ExitApplication As RoutedCommand = New RoutedCommand()
    Public Shared ReadOnly CreateNewProfile As RoutedCommand = New RoutedCommand()
    Public Shared ReadOnly OpenProfile As RoutedCommand = New RoutedCommand()
    Public Shared ReadOnly SaveProfile As RoutedCommand = New RoutedCommand()
    Public Shared ReadOnly SaveProfileAs As RoutedCommand = New RoutedCommand()
    Public Shared ReadOnly Ok As RoutedCommand = New RoutedCommand()
    Public Shared ReadOnly Apply As RoutedCommand = New RoutedCommand()
    Public Shared ReadOnly Cancel As RoutedCommand = New RoutedCommand()
    Public Shared ReadOnly OpenNotepad As RoutedCommand = New RoutedCommand()
    Public Shared ReadOnly Reload As RoutedCommand = New RoutedCommand()
    Public Shared ReadOnly Openprofilefolder As RoutedCommand = New RoutedCommand()
    Public Shared ReadOnly ShowAboutDialog As RoutedCommand = New RoutedCommand()
    Public Shared ReadOnly HelpTopics As RoutedCommand = New RoutedCommand()
    Public Shared ReadOnly DeleteSelectedItem As RoutedCommand = New RoutedCommand()
    Public Shared ReadOnly Undo As RoutedCommand = New RoutedCommand()
    Public Shared ReadOnly Redo As RoutedCommand = New RoutedCommand()
    Public Shared ReadOnly CompileScript As RoutedCommand = New RoutedCommand()
    Public Shared ReadOnly EnableScriptDebugging As RoutedCommand = New RoutedCommand()
    Public Shared ReadOnly CreateNewSqlNumberSeries As RoutedCommand = New RoutedCommand()
    Public Shared ReadOnly ReloadNumberSeries As RoutedCommand = New RoutedCommand()
    Public Shared ReadOnly SubmitChanges As RoutedCommand = New RoutedCommand()
    Public Shared ReadOnly CancelChanges As RoutedCommand = New RoutedCommand()
    Public Shared ReadOnly DeleteSqlNumberSeries As RoutedCommand = New RoutedCommand()
    Public Shared ReadOnly UpdateDataSetTables As RoutedCommand = New RoutedCommand()
    Public Shared ReadOnly UpdateDataSetData As RoutedCommand = New RoutedCommand()

End Class

Public Class EditorExceptionHandler
    Inherits SolbeLia.Wpf.UnhandledExceptionHandler

    ''' <summary>
    ''' Shows the exception in a modal dialog and returns True for every exception once the dialog
    ''' is closed.
    ''' </summary>
    Protected Overrides Function HandleException(ByVal ex As System.Exception) As Boolean

        Dim dialog As New SolbeLia.ObveVik.UserInterface.ExceptionDialog(ex)
        dialog.ShowDialog()
        Return True
    End Function

End Class

Public Class IconFactory

    ''' <summary>
    ''' Maps a profile element key to a new icon instance, so each call returns a separate object.
    ''' Several keys share one icon type; for example, DataTable and DataView both give
    ''' DataTableIcon, and Parameter and ParameterDefinition both give ParameterIcon.
    ''' </summary>
    Public Shared Function CreateIcon(ByVal key As String) As Object

        Select Case key
            Case "ParameterDefinitionGroup" : Return New ProfileIcons.ParameterGroupIcon
            Case "ParameterDefinition" : Return New ProfileIcons.ParameterIcon
            Case "Label" : Return New ProfileIcons.LabelIcon
            Case "UserInterface" : Return New ProfileIcons.UIIcon
            ' GroupBox deliberately takes the generic file icon rather than a type of its own.
            Case "GroupBox" : Return New ProfileIcons.FileIcon
            Case "ParameterLink" : Return New ProfileIcons.DimensionIcon
            Case "Button" : Return New ProfileIcons.ButtonIcon
            Case "AutoFill" : Return New ProfileIcons.AutoFillIcon
            Case "TextBox" : Return New ProfileIcons.TextBoxIcon
            Case "CheckBox" : Return New ProfileIcons.CheckBoxIcon
            Case "ComboBox" : Return New ProfileIcons.ComboBoxIcon
            Case "RadioButton" : Return New ProfileIcons.OptionIcon
            Case "TabControl" : Return New ProfileIcons.TabControlIcon
            Case "TabItem" : Return New ProfileIcons.TabItemIcon
            Case "ContentRow" : Return New ProfileIcons.ContentRowIcon
            Case "ParameterLinkDefinition" : Return New ProfileIcons.ParameterLinkDefIcon
            Case "ParameterLinkType" : Return New ProfileIcons.ParameterLinkTypeIcon
            Case "ParameterLinkItem" : Return New ProfileIcons.ParameterLinkItemIcon
            Case "LegacyNumberGenerator" : Return New ProfileIcons.LegacyNumberGeneratorIcon
            Case "SqlNumberGenerator" : Return New ProfileIcons.SQLNumberGeneratorIcon
            Case "XmlNumberGenerator" : Return New ProfileIcons.XmlNumberGeneratorIcon
            Case "DataSet" : Return New ProfileIcons.DataSetIcon
            Case "DataTable" : Return New ProfileIcons.DataTableIcon
            Case "DataView" : Return New ProfileIcons.DataTableIcon

            Case "FileSystemDataSource" : Return New ProfileIcons.FileSystemDataSourceIcon
            Case "DatabaseDataSource" : Return New ProfileIcons.DatabaseDataSourceIcon
            Case "XmlDataSource" : Return New ProfileIcons.XmlDataSourceIcon


            Case "TextFile" : Return New ProfileIcons.TextFileIcon
            Case "XmlFile" : Return New ProfileIcons.XMLFileIcon
            Case "MaterialDataSource" : Return New ProfileIcons.MaterialIcon
            Case "Query" : Return New ProfileIcons.QueryIcon


            Case "Parameter" : Return New ProfileIcons.ParameterIcon
            Case "ScriptActionDefinition" : Return New ProfileIcons.ComponentProcessorIcon
            Case "Material" : Return New ProfileIcons.MaterialIcon
            Case "FileNameDefinition" : Return New ProfileIcons.FileNameDefinitionIcon
            Case "DirectoryNameDefinition" : Return New ProfileIcons.DirectoryNameDefinitionIcon
            Case "ComponentProcessorDefinition" : Return New ProfileIcons.ComponentProcessorIcon

            ' An unknown key gives Nothing, which CommandIconSelector turns into
            ' Binding.DoNothing.
            Case Else : Return Nothing

        End Select

    End Function

    ''' <summary>
    ''' Picks an icon by comparing the exact runtime type, not by inheritance. A
    ''' ComponentProcessorCommand therefore reaches only its own branch, even though it is also a
    ''' CreateXmlElementCommand, and a subclass of any listed type falls through to Nothing.
    ''' </summary>
    Public Shared Function CreateIcon(ByVal c As Command) As Object

        If c.GetType Is GetType(DeleteSelectedItemCommand) Then
            Return New ProfileIcons.DeleteIcon

        ElseIf c.GetType Is GetType(CreateXmlElementCommand) Then
            ' Element-creating commands reuse the key-based table, so the toolbar icon matches the
            ' icon of the element the command inserts.
            Return CreateIcon(DirectCast(c, CreateXmlElementCommand).Key)

        ElseIf c.GetType Is GetType(ComponentProcessorCommand) Then

            ' The processor is asked first. If it returns Nothing, the generic component-processor
            ' icon is used, so a processor command always gets an icon, provided Processor has
            ' been set.
            Dim icon As Object = DirectCast(c, ComponentProcessorCommand).Processor.CreateIcon

            If icon Is Nothing Then
                icon = CreateIcon("ComponentProcessorDefinition")
            End If

            Return icon

        Else
            Return Nothing

        End If

    End Function

End Class

''' <summary>
''' Reports the expanded state of a bound XElement and remembers changes the user makes. The state
''' lives in a static dictionary, so it survives when item containers are recreated.
''' </summary>
<ValueConversion(GetType(XElement), GetType(Boolean))> _
Public Class IsExpandedConverter
    Implements IValueConverter

    ''' <summary>
    ''' Shared by every converter instance and keyed by the element instance. Elements seen for the
    ''' first time start collapsed.
    ''' </summary>
    Private Shared _cachedData As New Dictionary(Of XElement, Boolean)

    Private Shared _settings As SolbeLia.Library.Settings.SettingResource

    Public Shared Property Settings() As SolbeLia.Library.Settings.SettingResource
        Get
            Return _settings
        End Get
        Set(ByVal value As SolbeLia.Library.Settings.SettingResource)
            _settings = value

            ' Assigning a non-null settings resource resets the cache, so expansion state recorded
            ' before that point is discarded.
            If _settings IsNot Nothing Then
                ReadData()
            End If
        End Set
    End Property

    Public Sub SaveData()
    End Sub

    ''' <summary>
    ''' Replaces the dictionary with an empty one rather than clearing it in place.
    ''' </summary>
    Protected Shared Sub ReadData()

        _cachedData = New Dictionary(Of XElement, Boolean)

    End Sub

    ' The XElement bound to the element
    Private _thisElement As XElement

    ''' <summary>
    ''' The value must be a non-null XElement: DirectCast rejects other types, and the dictionary
    ''' rejects a null key.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim e = DirectCast(value, XElement)

        ' Registering the element here gives ConvertBack an existing entry to update. For example,
        ' element A converts to False, and after the user expands it ConvertBack stores True, so
        ' the next Convert for A returns True.
        If Not _cachedData.ContainsKey(e) Then _cachedData.Add(e, False)
        ' Each converter instance remembers only the first element it converted, so an instance is
        ' meant to serve a single binding.
        If _thisElement Is Nothing Then _thisElement = e

        Return _cachedData(e)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack

        ' Writes only for an element this instance has converted and that is still in the cache.
        ' An entry dropped by a ReadData reset is therefore not recreated here.
        If _thisElement IsNot Nothing AndAlso _cachedData.ContainsKey(_thisElement) Then
            _cachedData(_thisElement) = CBool(value)
        End If

        ' Returns DoNothing so the XElement source is never overwritten with a Boolean, while the
        ' state is kept in the cache.
        Return Binding.DoNothing
    End Function

End Class

Public Module XElementExtensions

    Public Function Path(ByVal e As XElement) As String

        Dim p As New Text.StringBuilder
        Dim child = e

        Do While child.Parent IsNot Nothing
            child = child.Parent
        Loop

        Return p.ToString

    End Function

End Module

Namespace My

    Partial Friend Class MyApplication

    End Class

End Namespace

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        ''' <summary>
        ''' Left Nothing until ResourceManager is first read, and then reused for every lookup.
        ''' </summary>
        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                ' Creates the manager lazily from the embedded resource base name in this
                ' assembly. It uses a plain null check without locking, so two threads may each
                ' build one, and the last assignment wins.
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SolbeLia.ObveVik.ProfileEditor.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property
    End Module

End Namespace

Namespace My

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "9.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' The Synchronized wrapper makes access to the shared settings instance thread-safe. It is
        ''' created once when the class is first used.
        ''' </summary>
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property
    End Class

End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.SolbeLia.ObveVik.ProfileEditor.My.MySettings
            Get
                ' Gives My.Settings the same shared synchronized instance on every read.
                Return Global.SolbeLia.ObveVik.ProfileEditor.My.MySettings.Default
            End Get
        End Property
    End Module

End Namespace
