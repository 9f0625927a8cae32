' Acts as the controller behind the profile editor window, managing an XML profile document and
' the commands that act on it. Each editor command is registered with an execute handler and a
' can-execute handler, and the current Profile is held in a dependency property. Every path that
' opens or creates a profile also replaces the undo/redo manager. Saving validates the document
' against a compiled schema set, writes it, and then hands the path to the host add-in.
' Drag-and-drop and deletion edit the live XElement tree, while each candidate drop is validated
' on detached copies and the answer is cached until the document changes.
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.SolidWorksAddin
Imports SolbeLia.ObveVik.UserInterface
Imports SolbeLia.Data
Imports SolbeLia.Data.DataSource
Imports SolbeLia.Library.Resources
Imports SolbeLia.Library.Settings
Imports SolbeLia.Library.Xml
Imports SolbeLia.Wpf
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports System.Xml.Linq
Imports System.Windows
Imports System.Xml.Schema
Imports System.Xml.XPath
Imports System.Windows.Data
Imports System.Windows.Input
Imports SolbeLia.ObveVik.Controllers
Imports SolbeLia.ObveVik.Resources
Imports SolbeLia.Scripting
Imports System.Diagnostics
Imports System.Windows.Threading
Imports SolbeLia.Wpf.Helpers
Imports <xmlns:data="http://www.solbelia.com/Schemas/Data.1.1.0.xsd">

''' <summary>
''' Derives from CommandSink, whose RegisterCommand pairs each command with its handlers. The
''' INotifyPropertyChanged event is raised only for Profile, in addition to the normal dependency
''' property notifications.
''' </summary>
Public Class ProfileEditor
    Inherits Wpf.CommandSink
    Implements INotifyPropertyChanged

    Public Const c_obveVikClassName As String = "{AF2B721A-8CFC-4C3E-B861-6ED0A083CDF6}"

    ''' <summary>
    ''' Gives each new, unsaved profile a default name (Profile1.xml, then Profile2.xml, and so on).
    ''' It is never reset while the editor lives.
    ''' </summary>
    Private _createdProfileIndex As Integer = 1

    ''' <summary>
    ''' Set only by UpdateWindowTitle and exposed through a read-only CLR wrapper, so bindings see
    ''' the title with its read-only and unsaved-change markers.
    ''' </summary>
    Public Shared ReadOnly DocumentNameProperty As DependencyProperty = _
        DependencyProperty.Register("DocumentName", _
                                    GetType(String), _
                                    GetType(ProfileEditor), _
                                    New FrameworkPropertyMetadata(String.Empty))


    'Dictionary<Dictionary<bool>> in which the topmost dictionary is the targetElement, and the key to lower dictionary is the elementToDrop; the lowest level is the IsValidDropTarget boolean
    Private _cachedDragDropData As New Dictionary(Of XElement, Dictionary(Of XElement, Boolean))

    ''' <summary>
    ''' Stays Nothing unless a host assigns ObveVikAddIn; while it is Nothing,
    ''' ReloadProfileInObveVik does nothing beyond a trace line.
    ''' </summary>
    Private _obveVikAddIn As IObveVikAddIn
    ''' <summary>
    ''' Built lazily by the Schemas property and then kept for the editor's lifetime.
    ''' </summary>
    Private _schemas As XmlSchemaSet = Nothing
    ''' <summary>
    ''' Recreated for each new or opened document root, so undo history never spans two profiles.
    ''' </summary>
    Private _undoRedoManager As UndoRedoManager

    Private _exceptionHandler As UnhandledExceptionHandler = New EditorExceptionHandler

    ''' <summary>
    ''' The order matters: InitializeStringResource reads the Language setting through
    ''' RegistrySettings, so the registry settings must be loaded first.
    ''' </summary>
    Public Sub New()
        Dim compiler = New ScriptCompiler(Me)
        ' The binding on Profile.Script, with this editor as its source, keeps the compiler's
        ' Script in step when the Profile is replaced or its script changes.
        Dim _binding = New Binding("Profile.Script")
        _binding.Source = Me
        BindingOperations.SetBinding(compiler, SolbeLia.ObveVik.ProfileEditor.ScriptCompiler.ScriptProperty, _binding)
        Me.SetValue(ScriptCompilerProperty, compiler)

        'Instantiate Number Editor Controller
        Me.SetValue(ProfileEditor.NumberSeriesEditorProperty, New NumberGeneratorController)

        RegisterCommand(EditorCommands.CreateNewProfile, AddressOf CreateNewProfile, AddressOf CanCreateNewProfile)

        RegisterCommand(EditorCommands.SaveProfileAs, AddressOf SaveProfileAs, AddressOf CanSaveProfileAs)
        RegisterCommand(EditorCommands.SaveProfile, AddressOf SaveProfile, AddressOf CanSaveProfile)
        RegisterCommand(EditorCommands.OpenProfile, AddressOf OpenProfile, AddressOf CanOpenProfile)
        RegisterCommand(EditorCommands.Ok, AddressOf Ok, AddressOf CanOk)
        RegisterCommand(EditorCommands.Cancel, AddressOf Cancel, AddressOf CanCancel)
        RegisterCommand(EditorCommands.Apply, AddressOf Apply, AddressOf CanApply)
        RegisterCommand(EditorCommands.OpenNotepad, AddressOf OpenNotepad, AddressOf CanOpenNotepad)
        RegisterCommand(EditorCommands.Reload, AddressOf Reload, AddressOf CanReload)
        RegisterCommand(EditorCommands.Openprofilefolder, AddressOf Openprofilefolder, AddressOf CanOpenprofilefolder)
        RegisterCommand(EditorCommands.ShowAboutDialog, AddressOf ShowAboutDialog, AddressOf CanShowAboutDialog)
        RegisterCommand(EditorCommands.HelpTopics, AddressOf HelpTopics, AddressOf CanHelpTopics)
        RegisterCommand(EditorCommands.DeleteSelectedItem, AddressOf DeleteSelectedItem, AddressOf CanDeleteSelectedItem)
        RegisterCommand(EditorCommands.Undo, AddressOf Undo, AddressOf CanUndo)
        RegisterCommand(EditorCommands.Redo, AddressOf Redo, AddressOf CanRedo)
        RegisterCommand(EditorCommands.CompileScript, AddressOf CompileScript, AddressOf CanCompileScript)
        RegisterCommand(EditorCommands.EnableScriptDebugging, AddressOf EnableScriptDebugging, AddressOf CanEnableScriptDebugging)
        RegisterCommand(EditorCommands.UpdateDataSetData, AddressOf UpdateDataSetData, AddressOf CanUpdateDataSet)
        RegisterCommand(EditorCommands.UpdateDataSetTables, AddressOf UpdateDataSetTables, AddressOf CanUpdateDataSet)

        InitializeRegistrySettings()
        InitializeStringResource()

    End Sub

    ''' <summary>
    ''' Asks before discarding unsaved changes, then starts the new profile in the folder of the
    ''' last edited profile, or in My Documents when no such path is recorded.
    ''' </summary>
    Private Sub CreateNewProfile(ByVal parameter As Object)
        If Not Me.Profile Is Nothing Then
            If Me.Profile.HasChanges Then
                Dim result = MsgBox("The current profile has unsaved changes. Are you sure you want create a new profile?", MsgBoxStyle.YesNo, "ProfileEditor")
                If result = MsgBoxResult.No Then Return
            End If
        End If

        Dim p As New Profile
        Dim mostRecentlyEditedProfileFullPath As String
        mostRecentlyEditedProfileFullPath = Me.RegistrySettings.Sections("General").Settings("PreviouslyEditedProfile").Value
        If String.IsNullOrEmpty(mostRecentlyEditedProfileFullPath) Then
            p.DirectoryName = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        Else
            p.DirectoryName = IO.Path.GetDirectoryName(mostRecentlyEditedProfileFullPath)
        End If
        ' Setting the dependency property runs OnPropertyChanged, which moves the event handlers
        ' to the new profile and updates the title. The file name is set afterwards, so
        ' FileNameChanged fires on the attached handler.
        Me.SetValue(ProfileProperty, p)
        Me.Profile.FileName = String.Format("Profile{0}.xml", _createdProfileIndex)
        _createdProfileIndex += 1

        ' The undo manager is tied to the new document root; edits made in the old tree are no
        ' longer undoable.
        _undoRedoManager = New UndoRedoManager(Profile.Document.Root)
    End Sub

    Private Function CanCreateNewProfile(ByVal parameter As Object) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Suggests the current name with a .cwpx extension, so Profile1.xml is offered as
    ''' Profile1.cwpx. The file name is changed only when the user confirms, and then the validating
    ''' save runs.
    ''' </summary>
    Private Sub SaveProfileAs(ByVal parameter As Object)
        Dim dlg As New System.Windows.Forms.SaveFileDialog()
        dlg.Filter = "ObveVik Profile Files (*.cwpx)|*.cwpx|XML Files (*.xml)|*.xml"
        dlg.FileName = IO.Path.GetFileNameWithoutExtension(Me.Profile.FileName) & ".cwpx"
        If (Not String.IsNullOrEmpty(Me.Profile.DirectoryName)) Then
            dlg.InitialDirectory = Me.Profile.DirectoryName
        End If
        If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Trace.WriteLine(String.Format("Saving profile as {0}...", dlg.FileName))
            Me.Profile.FileName = dlg.FileName
            SaveProfile()
        End If

    End Sub

    Private Function CanSaveProfileAs(ByVal parameter As Object) As Boolean
        If Me.Profile Is Nothing Then Return False
        Return True
    End Function

    ''' <summary>
    ''' A profile that has never been written goes through the Save As dialog so it gets a real
    ''' path; otherwise it saves in place. The parameter passed on is ignored by SaveProfileAs.
    ''' </summary>
    Private Sub SaveProfile(ByVal parameter As Object)

        If Me.Profile.DocumentIsNewAndHasNotYetBeenSaved Then
            SaveProfileAs(New Object)
        Else
            SaveProfile()
        End If
    End Sub

    ''' <summary>
    ''' Enabled only when there is something unsaved and a directory to save into.
    ''' </summary>
    Private Function CanSaveProfile(ByVal parameter As Object) As Boolean
        If Me.Profile Is Nothing Then Return False

        If String.IsNullOrEmpty(Me.Profile.DirectoryName) Then Return False

        Return Me.Profile.HasChanges
    End Function

    ''' <summary>
    ''' The first filter entry, which accepts both profile extensions, is the default. Loading and
    ''' its error handling are done by the string overload of OpenProfile.
    ''' </summary>
    Private Sub OpenProfile(ByVal parameter As Object)
        Dim dlg As New System.Windows.Forms.OpenFileDialog()
        dlg.Filter = "Supported Files (*.cwpx,*.xml)|*.cwpx;*.xml|ObveVik Profile Files (*.cwpx)|*.cwpx|XML Files (*.xml)|*.xml|All Files(*.*)|*.*"
        dlg.FilterIndex = 1
        If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            OpenProfile(dlg.FileName)
        End If
    End Sub

    Private Function CanOpenProfile(ByVal parameter As Object) As Boolean
        Return True
    End Function

    Private Sub OpenNotepad(ByVal parameter As Object)
        ' Quoting the full path keeps a path that contains spaces as a single argument.
        System.Diagnostics.Process.Start("notepad.exe", """" & Me.Profile.FullPath & """")
    End Sub

    ''' <summary>
    ''' Requires a file that already exists on disk, because a new profile has a path that has not
    ''' been written yet.
    ''' </summary>
    Private Function CanOpenNotepad(ByVal parameter As Object) As Boolean
        If Me.Profile Is Nothing Then Return False
        If String.IsNullOrEmpty(Me.Profile.DirectoryName) Then Return False
        If Me.Profile.DocumentIsNewAndHasNotYetBeenSaved Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Open or re-open a file
    ''' </summary>
    Friend Sub Reload(ByVal parameter As Object)
        ' Reopening discards in-memory edits, so the user confirms first when there are unsaved
        ' changes.
        If Me.Profile.HasChanges Then
            Dim result = MsgBox("The profile has unsaved changes. Are you sure you want to reload?", MsgBoxStyle.YesNo, "ProfileEditor")
            If result = MsgBoxResult.No Then Return
        End If
        Try
            ' The string overload replaces Profile, so Me.Profile on the next line is already the
            ' reloaded profile. An unrecognised document is handled inside that overload; any
            ' other failure reaches the Catch below.
            OpenProfile(Me.Profile.FullPath)

            _undoRedoManager = New UndoRedoManager(Me.Profile.Document.Root)

        Catch ex As Exception
            MsgBox("Unable to reload profile.")
        End Try
    End Sub

    Private Function CanReload(ByVal parameter As Object) As Boolean
        If Me.Profile Is Nothing Then Return False
        If String.IsNullOrEmpty(Me.Profile.DirectoryName) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Opens the profile's folder in the Windows shell.
    ''' </summary>
    Private Sub Openprofilefolder(ByVal sender As Object)
        Dim ProfileFolderFullPath As String
        ProfileFolderFullPath = Me.Profile.DirectoryName
        ' A trailing separator is trimmed so the argument does not end in a backslash right before
        ' the closing quote, for example C:\Profiles\ becomes C:\Profiles.
        If ProfileFolderFullPath.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
            ProfileFolderFullPath = ProfileFolderFullPath.Substring(0, ProfileFolderFullPath.Length - 1)
        End If
        System.Diagnostics.Process.Start("explorer.exe", """" & ProfileFolderFullPath & """")
    End Sub

    Private Function CanOpenprofilefolder(ByVal parameter As Object) As Boolean
        If Me.Profile Is Nothing Then Return False
        If String.IsNullOrEmpty(Me.Profile.DirectoryName) Then Return False
        Return True
    End Function

    Private Sub ShowAboutDialog(ByVal sender As Object)
        Dim aboutDialog As New AboutWindow
        aboutDialog.ShowDialog()
    End Sub

    Private Function CanShowAboutDialog(ByVal parameter As Object) As Boolean
        Return True
    End Function

    Private Sub HelpTopics(ByVal sender As Object)
        MsgBox("Not implemented.")
    End Sub
    Private Function CanHelpTopics(ByVal parameter As Object) As Boolean
        Return True
    End Function

    Private Sub Cancel(ByVal parameter As Object)
        ' Ends the application straight away, without checking HasChanges.
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Function CanCancel(ByVal parameter As Object) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Apply may leave changes unsaved, for example when the Save As dialog is cancelled or
    ''' validation fails. In that case the window stays open instead of shutting down.
    ''' </summary>
    Private Sub Ok(ByVal parameter As Object)
        Apply(parameter)
        If Me.Profile.HasChanges Then Return
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Function CanOk(ByVal parameter As Object) As Boolean
        If Me.Profile Is Nothing Then Return False
        If String.IsNullOrEmpty(Me.Profile.DirectoryName) Then Return False
        Return Me.Profile.HasChanges
    End Function

    ''' <summary>
    ''' Follows the same branch as the SaveProfile command: a first save goes through Save As, and
    ''' later saves write in place.
    ''' </summary>
    Private Sub Apply(ByVal parameter As Object)
        If Me.Profile.DocumentIsNewAndHasNotYetBeenSaved Then
            SaveProfileAs(Nothing)
        Else
            SaveProfile()
        End If
    End Sub

    Private Function CanApply(ByVal parameter As Object) As Boolean
        If Me.Profile Is Nothing Then Return False
        If String.IsNullOrEmpty(Me.Profile.DirectoryName) Then Return False
        Return Me.Profile.HasChanges
    End Function

    ''' <summary>
    ''' Removes the selected element from the live document. The document root itself, and the
    ''' direct children of the root, are never removed.
    ''' </summary>
    Private Sub DeleteSelectedItem(ByVal parameter As Object)
        If Me.SelectedItem Is Nothing Then Return

        Dim node = Me.SelectedItem
        If node.Parent Is Nothing Then Return

        ' When the selected element is the only child of a ContentRow, the wrapper is removed with
        ' it, so no empty ContentRow is left behind.
        If node.Parent.Name.LocalName = "ContentRow" Then
            If node.Parent.Elements.Count = 1 Then
                node = node.Parent
            End If
        End If

        If node.Parent Is node.Document.Root Then
            Return
        End If

        node.Remove()
        Try
            ' Validation runs on a text snapshot of the whole document after the removal; any
            ' exception is only written to debug output.
            Dim document = New XPathDocument(New StringReader(Me.Profile.Document.Root.ToString))
            Dim validationResult = XmlProcessor.ValidateXml(document, Me.Schemas)
        Catch ex As Exception
            Debug.WriteLine(ex.Message)
            Debug.WriteLine(ex.StackTrace)
        End Try

    End Sub

    Private Function CanDeleteSelectedItem(ByVal parameter As Object) As Boolean
        If SelectedItem Is Nothing Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Relies on CanUndo, which stays False until a profile has created the manager.
    ''' </summary>
    Private Sub Undo(ByVal parameter As Object)
        UndoRedoManager.Undo()
    End Sub

    Private Function CanUndo(ByVal parameter As Object) As Boolean
        If Me.UndoRedoManager Is Nothing Then Return False
        Return Me.UndoRedoManager.CanUndo
    End Function

    Private Sub Redo(ByVal parameter As Object)
        UndoRedoManager.Redo()
    End Sub

    Private Function CanRedo(ByVal parameter As Object) As Boolean
        If UndoRedoManager Is Nothing Then Return False
        Return UndoRedoManager.CanRedo
    End Function

    Public Sub CompileScript(ByVal o As Object)
        Me.ScriptCompiler.CompileScript()
    End Sub

    Private Function CanCompileScript(ByVal o As Object) As Boolean
        Return True
    End Function
    Private Sub EnableScriptDebugging(ByVal o As Object)
        System.Windows.MessageBox.Show("Not implemented")
    End Sub
    ''' <summary>
    ''' Enabled only while the selected element's local name is Script.
    ''' </summary>
    Private Function CanEnableScriptDebugging(ByVal o As Object) As Boolean
        If Me.SelectedItem Is Nothing Then Return False
        If Me.SelectedItem.Name.LocalName = "Script" Then Return True
        Return False
    End Function

    Private Sub UpdateCustomPropertyNames()
        ' Resets the custom property names to an empty array.
        Me.SetValue(CustomPropertyNamesProperty, New String() {})
    End Sub

    Private Sub UpdateDataSetTables(ByVal parameter As Object)
        UpdateDataSet(parameter, False)
    End Sub

    Private Sub UpdateDataSetData(ByVal parameter As Object)
        UpdateDataSet(parameter, True)
    End Sub

    ''' <summary>
    ''' Accepts either a DataSet XElement or the Id of one. An Id with no matching DataSet element,
    ''' or an empty parameter, does nothing. For example, the string Parts selects the first
    ''' data:DataSet whose Id attribute is Parts. The updateData flag is passed straight to
    ''' DataSet.Update: the UpdateDataSetData command sends True and UpdateDataSetTables sends
    ''' False.
    ''' </summary>
    Public Sub UpdateDataSet(ByVal parameter As Object, ByVal updateData As Boolean)
        Dim dataSetElement As XElement = TryCast(parameter, XElement)
        If dataSetElement Is Nothing Then
            Dim refId As String = TryCast(parameter, String)
            If String.IsNullOrEmpty(refId) Then
                Return
            Else

                Dim dataSetElements = (From e In Me.Profile.DataSets.<data:DataSet>
                                       Where e.@Id = refId
                                       Select e)

                If dataSetElements.Count > 0 Then
                    dataSetElement = dataSetElements.First
                Else
                    Return
                End If

            End If
        End If
        ' Both dictionaries are rebuilt from the current XML on every call. The data sources are
        ' resolved against the profile's folder and MaterialDatabasePaths.
        Dim dataSets = DataSetDictionary.Parse(Me.Profile.DataSets)
        Dim dataSources = DataSourceDictionary.Create(Me.Profile.DataSources, dataSets, Me.Profile.DirectoryName, Me.MaterialDatabasePaths)

        Dim selectedDataSet As DataSet
        If dataSets.ContainsKey(dataSetElement.@Id) Then

            selectedDataSet = dataSets(dataSetElement.@Id)
            selectedDataSet.Update(updateData)

            ' Only the child elements are replaced; the DataSet element itself, with its
            ' attributes, stays in the tree.
            dataSetElement.Elements.Remove()
            Dim xml = selectedDataSet.ToXml
            dataSetElement.Add(xml.Elements.ToArray)

            Dim dataSources2 As IEnumerable(Of Data.DataSource.DataSource)
            dataSources2 = From ds In dataSources.Values
                           Where ds.DataSet Is selectedDataSet
                           Select ds

            ' Only the first data source bound to this DataSet is written back, and only when it
            ' is stored as a FileSystemDataSource element with the same Id.
            If dataSources2.Count > 0 Then
                Dim fileSystemDataSourceElements = From e In Me.Profile.DataSources.<data:FileSystemDataSource>
                                                   Where e.@Id = dataSources2.First.Id
                                                   Select e

                If fileSystemDataSourceElements.Count > 0 Then
                    Dim fileSystemDataSourceElement = fileSystemDataSourceElements.First
                    Try
                        ' ToXml runs before the old children are removed. A
                        ' NotImplementedException therefore leaves the element unchanged instead
                        ' of emptied.
                        Dim newFileSystemDataSourceElement = dataSources2.First.ToXml
                        fileSystemDataSourceElement.Elements.Remove()
                        fileSystemDataSourceElement.Add(newFileSystemDataSourceElement.Elements.ToArray)

                    Catch ex As NotImplementedException
                    End Try
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enabled when any element under DataSources, of any kind, has a DataSetRef equal to the given
    ''' Id.
    ''' </summary>
    Private Function CanUpdateDataSet(ByVal parameter As Object) As Boolean
        Dim refId As String
        Dim element As XElement = TryCast(parameter, XElement)
        If element Is Nothing Then
            refId = TryCast(parameter, String)
        Else
            refId = element.@Id
        End If
        If String.IsNullOrEmpty(refId) Then Return False

        Dim dataSets = (From ds In Me.Profile.DataSources.Elements
                        Where ds.@DataSetRef = refId
                        Select ds)

        If dataSets.Count > 0 Then Return True


        Return False
    End Function

    ''' <summary>
    ''' Loads the editor's settings from a registry key under the current user's software settings;
    ''' RegistrySettings exposes them.
    ''' </summary>
    Private Sub InitializeRegistrySettings()
        Dim settings As SettingResource = New SettingResource()
        settings.RegistryKeyName = "Software\GarneRia Software\ObveVik Profile Editor"
        settings.ReadFromRegistry()
        Me.SetValue(RegistrySettingsProperty, settings)
    End Sub

    ''' <summary>
    ''' On first run, copies the string resource file from the install folder to a per-user
    ''' application data folder, creating that folder if needed. After that, the user copy is
    ''' loaded, or the installed copy when the user copy is missing.
    ''' </summary>
    Private Sub InitializeStringResource()
        Dim strings As New StringResource
        Dim resourcePath = "Resources\ProfileEditor.xml"
        Dim resourceFullPath = String.Format("{0}\{1}\{2}", Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), My.Application.Info.ProductName, resourcePath)
        Dim installDir = IO.Path.GetDirectoryName(Me.GetType.Assembly.Location)
        Dim resourceInstallPath = String.Format("{0}\{1}", installDir, resourcePath)

        If Not File.Exists(resourceFullPath) Then
            Dim di = New DirectoryInfo(IO.Path.GetDirectoryName(resourceFullPath))
            If Not di.Exists Then di.Create()
            Dim fi = New FileInfo(resourceInstallPath)
            fi.CopyTo(resourceFullPath)
        End If

        Dim resourceFile As String
        resourceFile = resourceFullPath
        If Not File.Exists(resourceFile) Then resourceFile = resourceInstallPath


        If File.Exists(resourceFile) Then strings.Load(resourceFile)

        Dim language As String
        language = Me.RegistrySettings.Sections("General").Settings("Language").Value
        If String.IsNullOrEmpty(language) Then language = "English"
        ' The setting may name the language ("English") or its culture ("en-US").
        Dim culture = Globalization.CultureInfo.GetCultures(Globalization.CultureTypes.AllCultures).FirstOrDefault(Function(c) c.Name = language OrElse c.EnglishName = language)
        ' A language value that matches no culture falls back to the en-US key. The key that is
        ' chosen must exist in strings.Languages.
        strings.CurrentLanguage = strings.Languages(If(culture Is Nothing, "en-US", culture.Name))
        Me.SetValue(StringsProperty, strings)
    End Sub

    Public Sub CreateNewProfile()
        Me.CreateNewProfile(Nothing)
    End Sub

    Public Sub DeleteSelectedItem()
        Me.DeleteSelectedItem(Nothing)
    End Sub

    ''' <summary>
    ''' Saves only a document that passes schema validation. On success, the path is stored as the
    ''' last edited profile and the add-in is told to load or reload it. On failure, each error is
    ''' listed on its own line in one message box.
    ''' </summary>
    Public Sub SaveProfile()

        Trace.WriteLine("Saving profile...")

        ' The snapshot is taken before namespace declarations are stripped from the live root, so
        ' validation checks the tree as it stood before that step.
        Dim document As New XPathDocument(New StringReader(Me.Profile.Document.Root.ToString))
        XmlProcessor.RemoveNamespaceDeclarations(Me.Profile.Document.Root)
        Dim validationResult = XmlProcessor.ValidateXml(document, Schemas)
        If validationResult.IsValid Then
            Me.Profile.Save()
            Me.RegistrySettings.Sections("General").Settings("PreviouslyEditedProfile").Value = Me.Profile.FullPath
            'Update ObveVik with the new profile
            ReloadProfileInObveVik()
        Else
            Dim message As String = "Unable to save profile. The document contains the following errors:"
            Dim ve As String
            For Each ve In validationResult.Errors
                message = message & ControlChars.NewLine & ve
            Next
            System.Windows.MessageBox.Show(message)
        End If

    End Sub

    ''' <summary>
    ''' Loads into a fresh Profile and replaces the current one only when loading succeeds. An
    ''' unrecognised document is reported, and an empty new profile is created in its place.
    ''' </summary>
    Public Sub OpenProfile(ByVal fileName As String)
        Try
            Dim newProfile = New Profile

            Dim conversionResult = newProfile.Load(fileName)
            ' A converted file gets a new name so the original is not overwritten. For example, if
            ' CurrentVersion were 2, Shop.cwpx would become Shop.2.cwpx.
            If conversionResult.ConversionLevel > ConversionLevel.None Then
                Dim fileNameOnly = IO.Path.GetFileName(fileName)
                Dim newFileName = String.Format(Globalization.CultureInfo.CurrentCulture, _
                                                                "{0}.{1}{2}", IO.Path.GetFileNameWithoutExtension(fileNameOnly), _
                                                                conversionResult.CurrentVersion, IO.Path.GetExtension(fileNameOnly))
                Dim profileConversionText = String.Format("The profile {0} was converted to the latest profile version during loading. The profile will be saved to a new filename {1} when the profile is saved.", fileNameOnly, newFileName)
                newProfile.FileName = newFileName
                MsgBox(profileConversionText)
            End If

            _undoRedoManager = New UndoRedoManager(newProfile.Document.Root)

            ' The recorded path is read after any rename above. The profile is made current last,
            ' after its undo manager already exists.
            Me.RegistrySettings.Sections("General").Settings("PreviouslyEditedProfile").Value = newProfile.FullPath
            Me.SetValue(ProfileProperty, newProfile)
        Catch ex As UnknownDocumentException
            Dim messageText = "The document was not recognized as a valid ObveVik profile: " & ex.Message
            MsgBox(messageText)
            'Create an empty profile and don't save it.
            CreateNewProfile()
        End Try
    End Sub

    ''' <summary>
    ''' Forces active profile in obvevik to be reloaded
    ''' </summary>
    Public Sub ReloadProfileInObveVik()
        Trace.WriteLine("Trying to reload profile in ObveVik...")
        Trace.Indent()
        Try

            ' Check if CW is avaiable
            If _obveVikAddIn Is Nothing Then
                Trace.WriteLine("Failed to get ObveVik handle!")
                Return
            End If

            ' Compares the add-in's active profile with this profile using ordinal String.Equals.
            ' A path that differs only in letter case goes through LoadProfile instead of
            ' ReloadProfile.
            Dim ui = System.Windows.Threading.Dispatcher.CurrentDispatcher
            Dim profileFileName As String = _obveVikAddIn.GetActiveProfileName

            Trace.WriteLine(String.Format("Current profile in ObveVik seems to be {0}", profileFileName))

            ' Reload profile if possible
            If profileFileName.Equals(Me.Profile.FullPath) Then
                Trace.WriteLine("Reloading profile...")
                _obveVikAddIn.ReloadProfile()

            Else
                _obveVikAddIn.LoadProfile(Me.Profile.FullPath)

            End If

        Catch ex As Exception
            Trace.WriteLine("Unhandled exception occured when trying to reload profile in ObveVik: " & ex.Message)
            Throw
        Finally
            Trace.Unindent()
        End Try
    End Sub

    ''' <summary>
    ''' Detaches itself when it runs, so it handles at most one completion of each operation it was
    ''' attached to.
    ''' </summary>
    Private Sub DispatcherOperationCompletedHandler(ByVal sender As Object, ByVal e As EventArgs)
        Trace.WriteLine("Profile activated successfully")
        Dim op As DispatcherOperation = CType(sender, DispatcherOperation)
        RemoveHandler op.Completed, AddressOf Me.DispatcherOperationCompletedHandler
    End Sub

    ''' <summary>
    ''' Answers are cached per target and per dropped element, keyed by element identity, and kept
    ''' until the profile document changes. A null target gives False and is not cached.
    ''' </summary>
    Private Function IsValidDropTarget(ByVal targetElement As XElement, ByVal elementToDrop As XElement) As Boolean
        Dim isValid As Boolean = False

        If Not targetElement Is Nothing Then

            Dim targetDictionary As Dictionary(Of XElement, Boolean) = Nothing

            If _cachedDragDropData.ContainsKey(targetElement) Then
                targetDictionary = _cachedDragDropData.Item(targetElement)
            Else
                targetDictionary = New Dictionary(Of XElement, Boolean)
                _cachedDragDropData.Add(targetElement, targetDictionary)
            End If

            If targetDictionary.ContainsKey(elementToDrop) Then
                isValid = targetDictionary.Item(elementToDrop)
            Else
                isValid = ValidateDropTarget(targetElement, elementToDrop)
                targetDictionary.Add(elementToDrop, isValid)
            End If
        End If

        Return isValid
    End Function

    ''' <summary>
    ''' Works on detached copies of both elements, so the live document is never changed and its
    ''' Changed event does not clear the drop cache. The copied target, with the dropped copy
    ''' appended as its last child, is validated alone against the schema set.
    ''' </summary>
    Private Function ValidateDropTarget(ByVal targetElement As XElement, ByVal elementToDrop As XElement) As Boolean
        Dim ret As Boolean = False

        'Copy the target element.
        Dim tempTargetElement As New XElement(targetElement)

        'Copy the elementToDrop to the targetElement and
        ' validate the subtree.
        Dim tempElementToDrop As New XElement(elementToDrop)
        ' The dropped copy gets the Id TempId, so its original Id never appears twice in the
        ' subtree. This matters, for example, when an element is checked against its own current
        ' parent.
        If Not tempElementToDrop.Attribute("Id") Is Nothing Then
            tempElementToDrop.Attribute("Id").Value = "TempId"
        End If
        tempTargetElement.Add(tempElementToDrop)

        Dim document As New XPathDocument(New StringReader(tempTargetElement.ToString))
        Dim validationResult = XmlProcessor.ValidateXml(document, Schemas)
        If validationResult.IsValid Then
            ret = True
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Tries up to four pairs, in order: the command's Element on the target, its ParentElement on
    ''' the target, Element on the target's parent, and ParentElement on the target's parent. With
    ''' target T, parent P and grandparent G, the inner overload also tests each target's parent, so
    ''' levels up to G can be reached. Without a ParentElement, only the first pair is tried.
    ''' </summary>
    Public Function CanDrop(ByVal targetElement As XElement, _
                            ByVal commandToDrop As CreateXmlElementCommand, _
                            ByVal Effects As DragDropEffects, ByVal keys As DragDropKeyStates) As DragDropEffects
        'This will determine if the element can be dropped and return the drag drop effect.
        'Then, DoDrop will either be fired or not based on the returned drag drop effect from this method.
        'This method checks if the element to drop is valid for any one of the levels:
        ' The nodes in then element or its parents.

        Dim ret As DragDropEffects = DragDropEffects.None

        'Try the first node in the command
        ' and try to add it to the targetElement and each of its parents up
        ' until the rootnode of the document. If it is valid at any level, then return
        ' it is Ok to drop.
        ret = CanDrop(targetElement, commandToDrop.Element, Effects, keys)

        If ret = DragDropEffects.None And Not commandToDrop.ParentElement Is Nothing Then
            'The base command did not work, try the parent node if it exists.
            ret = CanDrop(targetElement, commandToDrop.ParentElement, Effects, keys)

            If ret = DragDropEffects.None AndAlso Not targetElement.Parent Is Nothing Then
                ret = CanDrop(targetElement.Parent, commandToDrop.Element, Effects, keys)

                If ret = DragDropEffects.None Then
                    ret = CanDrop(targetElement.Parent, commandToDrop.ParentElement, Effects, keys)
                End If
            End If
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Refuses to drop an element onto itself or into its own subtree, comparing by reference.
    ''' Otherwise it allows Copy or Move when the element is valid directly under the target or
    ''' under the target's parent, whatever Effects and keys hold.
    ''' </summary>
    Public Function CanDrop(ByVal targetElement As XElement, _
                            ByVal elementToDrop As XElement, _
                            ByVal Effects As DragDropEffects, ByVal keys As DragDropKeyStates) As DragDropEffects

        Dim ret As DragDropEffects = DragDropEffects.None

        'first check if the item to be dropped is an ancestor or a target or its ancestors.
        If elementToDrop.DescendantNodes.Contains(targetElement) Or elementToDrop.Equals(targetElement) Then
            'If this is the case, then we will not allowed to drop this.
            Return ret
        End If

        If ret = DragDropEffects.None Then
            'Test if there is a valid drop target at the targetElement node level
            If IsValidDropTarget(targetElement, elementToDrop) Then
                ret = DragDropEffects.Copy Or DragDropEffects.Move
            Else
                'Check if the parent is a drop target
                If Not targetElement.Parent Is Nothing Then
                    If IsValidDropTarget(targetElement.Parent, elementToDrop) Then
                        ret = DragDropEffects.Copy Or DragDropEffects.Move
                    End If
                End If
            End If
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Direct children of the document root cannot be dragged; every other element may be copied or
    ''' moved.
    ''' </summary>
    Public Function CanDrag(ByVal elementToDrag As XElement) As DragDropEffects
        'Can't drag the schema root
        If elementToDrag.Parent Is elementToDrag.Document.Root Then Return DragDropEffects.None

        Return DragDropEffects.Copy Or DragDropEffects.Move

    End Function

    ''' <summary>
    ''' Repeats the search order of the command overload of CanDrop, but remembers which target and
    ''' element succeeded. Only that pair is passed to the element overload, which again decides
    ''' between the target and its parent.
    ''' </summary>
    Public Sub DoDrop(ByVal targetElement As XElement, _
                             ByVal commandToDrop As CreateXmlElementCommand, _
                             ByVal Effects As DragDropEffects, ByVal keys As DragDropKeyStates)

        'If the elementToDrop is a command, then we should
        ' check the element in the command and its parent element for dropping.
        Dim elementTargetCheck As XElement = targetElement
        Dim droppedElement As XElement = commandToDrop.Element

        Dim drag_drop_effects As DragDropEffects
        drag_drop_effects = CanDrop(elementTargetCheck, droppedElement, Effects, keys)

        If drag_drop_effects = DragDropEffects.None And Not commandToDrop.ParentElement Is Nothing Then
            'The first command did not work, try the parent if it exists

            droppedElement = commandToDrop.ParentElement

            drag_drop_effects = CanDrop(elementTargetCheck, droppedElement, Effects, keys)

            If drag_drop_effects = DragDropEffects.None Then
                'Then, try the parent of the target and the first node in the command
                elementTargetCheck = targetElement.Parent
                droppedElement = commandToDrop.Element

                drag_drop_effects = CanDrop(elementTargetCheck, droppedElement, Effects, keys)

                If drag_drop_effects = DragDropEffects.None Then
                    'Finally, try the parent of the target and the parent of the first node in the command
                    droppedElement = commandToDrop.ParentElement

                    drag_drop_effects = CanDrop(elementTargetCheck, droppedElement, Effects, keys)
                End If
            End If

        End If

        If drag_drop_effects <> DragDropEffects.None Then
            DoDrop(elementTargetCheck, droppedElement, Effects, keys)
        End If
    End Sub
    ''' <summary>
    ''' Inserts elementToDrop at the target, or at the target's parent. Wrapping it in a ContentRow
    ''' is preferred; when the wrapper fits at neither level, the bare element is tried at the same
    ''' two levels.
    ''' </summary>
    Public Sub DoDrop(ByVal targetElement As XElement, _
                                ByVal elementToDrop As XElement, _
                                ByVal effects As DragDropEffects, _
                                ByVal keyState As DragDropKeyStates)
        'If the target is already a child of, or the same as the element to be dropped, then return
        If elementToDrop.DescendantNodes.Contains(targetElement) Or elementToDrop.Equals(targetElement) Then Return

        'If keyState is control, then we are using the "copy" drop and should not delete the node after drop.

        'First check if the node to be dropped can be a node of targetElement or its next sibling. Then,
        'Check if the node to be dropped can have children. If so,
        ' wrap the elementToDrop with the <ContentRow></ContentRow> element, add the
        ' <ContentRow></ContentRow> element as the parent of elementToDrop, then add it normally.

        Dim tc As XElement = targetElement
        Dim dtc As XElement = elementToDrop

        Dim drag_drop_effects As DragDropEffects = DragDropEffects.None

        Dim contentRowElement As XElement

        'Check if the elementToDrop wrapped in a ContentRow can be dropped.
        contentRowElement = <cw:ContentRow xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.5.10.0.xsd"/>

        ' LINQ to XML clones an element that already has a parent when it is added elsewhere. An
        ' element taken from the document therefore stays in place here, and the wrapper holds a
        ' copy. An element with no parent is attached directly.
        contentRowElement.Add(elementToDrop)

        If IsValidDropTarget(tc, contentRowElement) Then
            'The contentRowElement can be dropped, so replace the elementToDrop by the content row element
            drag_drop_effects = DragDropEffects.Copy Or DragDropEffects.Move
            dtc = contentRowElement
        Else
            'Check the parent now
            If Not tc.Parent Is Nothing Then
                If IsValidDropTarget(tc.Parent, contentRowElement) Then
                    'The contentRowElement can be dropped as a peer of the targetElement, so replace the elementToDrop by the content row element
                    tc = tc.Parent
                    dtc = contentRowElement
                    drag_drop_effects = DragDropEffects.Copy Or DragDropEffects.Move
                End If
            End If
        End If


        If drag_drop_effects = DragDropEffects.None Then
            'Check if the elementToDrop can be dropped as is.
            If IsValidDropTarget(tc, elementToDrop) Then
                drag_drop_effects = DragDropEffects.Copy Or DragDropEffects.Move
            Else
                'Check the parent now
                If Not tc.Parent Is Nothing Then
                    If IsValidDropTarget(tc.Parent, elementToDrop) Then
                        'The elementToDrop can be dropped as a peer of the targetElement
                        tc = tc.Parent
                        drag_drop_effects = DragDropEffects.Copy Or DragDropEffects.Move
                    End If
                End If
            End If
        End If

        If drag_drop_effects = DragDropEffects.None Then
            'Cannot drop anywhere. Drop event never should have occurred.
            Return
        End If

        ' The source is removed only for a Move without the Ctrl key, and only when the element
        ' belongs to a document. A command element that is merely attached to the temporary
        ' wrapper has no document and is kept. Removing it also clears the drop cache through the
        ' Changed event.
        If ((effects And DragDropEffects.Move) = DragDropEffects.Move And (keyState And DragDropKeyStates.ControlKey) = 0 And Not elementToDrop.Document Is Nothing) Then
            'If an element that has been validated to be dropped is a ContentRow element and has only one element, then it should be deleted
            Dim removableElement As XElement
            removableElement = elementToDrop
            If Not elementToDrop.Parent Is Nothing Then

                ' As in DeleteSelectedItem, a ContentRow that would be left empty is removed
                ' together with its only child.
                If elementToDrop.Parent.Name.LocalName = "ContentRow" Then
                    If elementToDrop.Parent.Elements.Count = 1 Then
                        removableElement = elementToDrop.Parent
                    End If
                End If
            End If
            removableElement.Remove()
        End If

        'Insert the element or its parent into the document appropriately.
        If Not tc Is targetElement AndAlso Not targetElement.NextNode Is Nothing AndAlso targetElement.NextNode.NodeType() = XmlNodeType.Element Then
            'Insert after the target element.
            Trace.WriteLine(String.Format("Adding {0} after {1}", elementToDrop.Name.LocalName, targetElement.Name.LocalName))
            targetElement.AddAfterSelf(dtc)
        Else
            'Insert inside the target element.
            Trace.WriteLine(String.Format("Adding {0} inside {1}", elementToDrop.Name.LocalName, tc.Name.LocalName))
            tc.Add(dtc)
        End If

    End Sub

    ''' <summary>
    ''' Must be assigned by the host before saving can notify the add-in.
    ''' </summary>
    Public Property ObveVikAddIn() As IObveVikAddIn
        Get
            Return _obveVikAddIn
        End Get
        Set(ByVal value As IObveVikAddIn)
            _obveVikAddIn = value
        End Set
    End Property

    ''' <summary>
    ''' When Profile changes, handlers move from the old profile to the new one, the compiler gets
    ''' the new script, and PropertyChanged is raised for listeners that do not use dependency
    ''' properties. The title is refreshed on every property change. The nested change from setting
    ''' DocumentName stops because setting an equal value raises no further change.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)
        If e.Property Is ProfileProperty Then
            If Not e.OldValue Is Nothing Then RemoveProfileEventHandlers(e.OldValue)
            If Not e.NewValue Is Nothing Then

                AddProfileEventHandlers(e.NewValue)

                Me.ScriptCompiler.Script = Me.Profile.Script

            End If

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Profile"))
        End If

        UpdateWindowTitle()
    End Sub

    Private Sub RemoveProfileEventHandlers(ByVal p As Profile)
        RemoveHandler p.FileNameChanged, AddressOf FileNameChangedHandler
        RemoveHandler p.DirectoryNameChanged, AddressOf DirectoryNameChanged
        RemoveHandler p.HasChangesChanged, AddressOf HasChangesChanged
        RemoveHandler p.Document.Changed, AddressOf DocumentChangedHandler
    End Sub

    Private Sub AddProfileEventHandlers(ByVal p As Profile)
        AddHandler p.FileNameChanged, AddressOf FileNameChangedHandler
        AddHandler p.DirectoryNameChanged, AddressOf DirectoryNameChanged
        AddHandler p.HasChangesChanged, AddressOf HasChangesChanged
        AddHandler p.Document.Changed, AddressOf DocumentChangedHandler
    End Sub

    Private Sub FileNameChangedHandler(ByVal sender As Object, ByVal e As EventArgs)
        UpdateWindowTitle()
    End Sub

    Private Sub DirectoryNameChanged(ByVal sender As Object, ByVal e As EventArgs)
        UpdateWindowTitle()
    End Sub

    Private Sub HasChangesChanged(ByVal sender As Object, ByVal e As EventArgs)
        UpdateWindowTitle()
    End Sub

    ''' <summary>
    ''' Any change to the document can change which drops are valid, so the whole cache is
    ''' discarded.
    ''' </summary>
    Private Sub DocumentChangedHandler(ByVal sender As Object, ByVal e As XObjectChangeEventArgs)
        _cachedDragDropData.Clear()
    End Sub

    ''' <summary>
    ''' Builds the title from the file name, then the read-only marker, then the unsaved marker, for
    ''' example Profile1.xml (Read-Only)*. With no profile or no file name, the previous title is
    ''' left as it was.
    ''' </summary>
    Private Sub UpdateWindowTitle()
        Dim newtitle = String.Empty

        If Not Me.Profile Is Nothing AndAlso Not String.IsNullOrEmpty(Me.Profile.FileName) Then
            newtitle = Me.Profile.FileName
            If Me.Profile.IsReadOnly Then
                newtitle = newtitle & " (Read-Only)"
            End If
            If Me.Profile.HasChanges Then
                newtitle = newtitle & "*"
            End If
            Me.SetValue(DocumentNameProperty, newtitle)
        End If
    End Sub


    Public ReadOnly Property DocumentName() As String
        Get
            Return Me.GetValue(DocumentNameProperty)
        End Get
    End Property

    Public Shared ReadOnly StringsProperty As DependencyProperty = _
        DependencyProperty.Register("Strings", _
                                    GetType(StringResource), _
                                    GetType(ProfileEditor), _
                                    New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly RegistrySettingsProperty As DependencyProperty = _
        DependencyProperty.Register("RegistrySettings", _
                                    GetType(SettingResource), _
                                    GetType(ProfileEditor), _
                                    New FrameworkPropertyMetadata(Nothing))


    Public ReadOnly Property Strings() As StringResource
        Get
            Return Me.GetValue(StringsProperty)
        End Get
    End Property

    Public ReadOnly Property RegistrySettings() As SettingResource
        Get
            Return Me.GetValue(RegistrySettingsProperty)
        End Get
    End Property

    ''' <summary>
    ''' Loaded from the Schemas folder next to the executing assembly on first use and compiled
    ''' once. The compiled ElementSchemaType and ContentTypeParticle values that
    ''' GetValidChildElements reads depend on this compile step.
    ''' </summary>
    Protected ReadOnly Property Schemas() As XmlSchemaSet
        Get
            If _schemas Is Nothing Then
                _schemas = New XmlSchemaSet
                _schemas.Add(Nothing, IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location) & "\Schemas\Profile.5.10.0.xsd")
                _schemas.Compile()
            End If
            Return _schemas
        End Get
    End Property

    ''' <summary>
    ''' Nothing until the first profile is created or opened.
    ''' </summary>
    Public ReadOnly Property UndoRedoManager() As UndoRedoManager
        Get
            Return _undoRedoManager
        End Get
    End Property

    Public Shared ReadOnly ProposedCustomPropertyNamesProperty As DependencyProperty = _
        DependencyProperty.Register("ProposedCustomPropertyNames", _
                                    GetType(String()), _
                                    GetType(ProfileEditor), _
                                    New FrameworkPropertyMetadata(Nothing))
    Public ReadOnly Property ProposedCustomPropertyNames() As String()
        Get
            Return Me.GetValue(ProposedCustomPropertyNamesProperty)
        End Get

    End Property

    Public Shared ReadOnly ScriptCompilerProperty As DependencyProperty = _
        DependencyProperty.Register("ScriptCompiler", _
                                    GetType(ScriptCompiler), _
                                    GetType(ProfileEditor), _
                                    New FrameworkPropertyMetadata(Nothing))

    Public ReadOnly Property ScriptCompiler() As ScriptCompiler
        Get
            Return Me.GetValue(ScriptCompilerProperty)
        End Get
    End Property

    Public Shared ReadOnly NumberSeriesEditorProperty As DependencyProperty = _
        DependencyProperty.Register("NumberSeriesEditor", _
                                    GetType(NumberGeneratorController), _
                                    GetType(ProfileEditor), _
                                    New FrameworkPropertyMetadata(Nothing))

    Public ReadOnly Property NumberSeriesEditor() As NumberGeneratorController
        Get
            Return Me.GetValue(NumberSeriesEditorProperty)
        End Get
    End Property

    Public Shared ReadOnly ProfileProperty As DependencyProperty = _
        DependencyProperty.Register("Profile", _
                                    GetType(Profile), _
                                    GetType(ProfileEditor), _
                                    New FrameworkPropertyMetadata(Nothing))

    Public ReadOnly Property Profile() As Profile
        Get
            Return Me.GetValue(ProfileProperty)
        End Get
    End Property

    Public Shared ReadOnly SelectedItemProperty As DependencyProperty = _
        DependencyProperty.Register("SelectedItem", _
                                    GetType(XElement), _
                                    GetType(ProfileEditor), _
                                    New FrameworkPropertyMetadata(Nothing))

    Public Property SelectedItem() As XElement
        Get
            Return Me.GetValue(SelectedItemProperty)
        End Get
        Set(ByVal value As XElement)
            Me.SetValue(SelectedItemProperty, value)
        End Set
    End Property

    Protected ReadOnly Property ExceptionHandler() As UnhandledExceptionHandler
        Get
            Return _exceptionHandler
        End Get
    End Property


    Public Shared ReadOnly CustomPropertyNamesProperty As DependencyProperty = _
        DependencyProperty.Register("CustomPropertyNames", _
                                    GetType(String()), _
                                    GetType(ProfileEditor), _
                                    New FrameworkPropertyMetadata(New String() {}))

    ''' <summary>
    ''' Reset to an empty array by UpdateCustomPropertyNames.
    ''' </summary>
    Public Property CustomPropertyNames() As String()
        Get
            Return Me.GetValue(CustomPropertyNamesProperty)
        End Get
        Set(ByVal value As String())
            Me.SetValue(CustomPropertyNamesProperty, value)
        End Set
    End Property

    Public Shared ReadOnly MaterialDatabasePathsProperty As DependencyProperty = _
        DependencyProperty.Register("MaterialDatabasePaths", _
                                    GetType(String()), _
                                    GetType(ProfileEditor), _
                                    New FrameworkPropertyMetadata(New String() {}))

    ''' <summary>
    ''' Passed to DataSourceDictionary.Create when a DataSet is updated.
    ''' </summary>
    Public Property MaterialDatabasePaths() As String()
        Get
            Return Me.GetValue(MaterialDatabasePathsProperty)
        End Get
        Set(ByVal value As String())
            Me.SetValue(MaterialDatabasePathsProperty, value)
        End Set
    End Property

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Lists the element declarations allowed as children of sourceElement, found through its
    ''' global declaration in the schema set. Only a complex type whose content is a sequence is
    ''' handled, and only the sequence's own element items are returned; choices, groups and nested
    ''' sequences inside it are skipped. Any other case gives an empty array.
    ''' </summary>
    Public Function GetValidChildElements(ByVal sourceElement As XElement) As XmlSchemaElement()

        Dim l = New List(Of XmlSchemaElement)
        Dim xqname = New XmlQualifiedName(sourceElement.Name.LocalName, sourceElement.Name.NamespaceName)
        If Schemas.GlobalElements.Contains(xqname) Then
            Dim se = CType(Schemas.GlobalElements(xqname), XmlSchemaElement)
            Dim sct = TryCast(se.ElementSchemaType, XmlSchemaComplexType)
            If Not sct Is Nothing Then
                Dim ss = TryCast(sct.ContentTypeParticle, XmlSchemaSequence)
                If Not ss Is Nothing Then
                    Dim it As Object
                    Dim en = ss.Items.GetEnumerator()
                    While en.MoveNext()
                        it = en.Current
                        If it.GetType Is GetType(XmlSchemaElement) Then l.Add(it)
                    End While
                End If
            End If
        End If

        Return l.ToArray
    End Function

End Class
