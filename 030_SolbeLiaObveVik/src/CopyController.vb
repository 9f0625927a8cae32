' Implements the copy mode of the document manager. It reads the profile XML for the mode whose Id
' equals ModeId and builds the copy command, script commands and other processor commands from it.
' For each flattened component it computes a proposed new file name and directory, using file-name
' and directory-name definitions chosen per document type. It keeps checked states consistent
' across ancestors, children and related drawings. Initialize must build the name generator and
' the two type maps before any naming runs, and the copy command stays disabled until
' OnActiveDocumentUpdated reports that the document has loaded.
Imports SolbeLia.Cad
Imports SolbeLia.ObveVik.Controllers.ResourceController
Imports SolbeLia.ObveVik.Controllers
Imports SolbeLia.ObveVik.Resources
Imports SolbeLia.ObveVik.UserInterface
Imports System.IO
Imports SolbeLia.Scripting
Imports SolbeLia.Interfaces
Partial Public Class CopyController
    Inherits DocumentManagerController

    ''' <summary>
    ''' Fixes the flattening options for copy mode: drawings are flattened into the component list,
    ''' cut-list items are not, and flattening uses the copy variant.
    ''' </summary>
    Friend Sub New(container As SolbeLia.ObveVik.Resources.ResourceContainer, modeId As String)
        MyBase.New(container, modeId)
        IncludeDrawings = True
        IncludeCutListItems = False
        FlattenMode = FlatteningMode.CopyMode
    End Sub

    ''' <summary>
    ''' Backing field for TargetFolder; it is prefixed to every checked component's proposed
    ''' directory.
    ''' </summary>
    Private _targetFolder As String

    ''' <summary>
    ''' Setting the folder recomputes the proposed names of all flattened components right away, so
    ''' the names shown always match the current folder. The value is stored as given; a single
    ''' trailing separator is trimmed later, only when no subfolder is added.
    ''' </summary>
    Public Property TargetFolder() As String
        Get
            Return _targetFolder
        End Get
        Set(ByVal value As String)
            ' Set the target folder.
            _targetFolder = value
            ' Update the proposed file names.
            UpdateTargetFolderToComponents()
        End Set
    End Property

    ''' <summary>
    ''' RootComponents holds every flattened component, not just the top one.
    ''' UpdateProposedFileNameAndPath also recurses into children and related drawings, so a
    ''' component may be recomputed several times here; each pass gives the same result for the same
    ''' state.
    ''' </summary>
    Private Sub UpdateTargetFolderToComponents()
        For Each component In RootComponents
            UpdateProposedFileNameAndPath(component)
        Next
    End Sub

    Private _saveReferencedFiles As Boolean

    ''' <summary>
    ''' Read by CopyCommand before the copy runs and passed on when the copied root document is
    ''' reopened.
    ''' </summary>
    Public Property SaveReferencedFiles() As Boolean
        Get
            Return _saveReferencedFiles
        End Get
        Set(ByVal value As Boolean)
            _saveReferencedFiles = value
        End Set
    End Property

    ''' <summary>
    ''' Copied onto each script-for-checked-components command only when that command is created in
    ''' InitializeScriptCommands, so changing it later does not reach existing commands.
    ''' </summary>
    Private _executeScriptActionsToLibraryComponents As Boolean = False

    Public Property ExecuteScriptActionsToLibraryComponents() As Boolean
        Get
            Return _executeScriptActionsToLibraryComponents
        End Get
        Set(ByVal value As Boolean)
            _executeScriptActionsToLibraryComponents = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to true; after a successful copy, CopyCommand either opens the copied root document
    ''' or only switches to the none mode.
    ''' </summary>
    Private _openTargetModelAfterCopy As Boolean = True

    Public Property OpenTargetModelAfterCopy() As Boolean
        Get
            Return _openTargetModelAfterCopy
        End Get
        Set(ByVal value As Boolean)
            _openTargetModelAfterCopy = value
        End Set
    End Property

    ''' <summary>
    ''' Used in two places: naming keeps a library component's original file name when this is true,
    ''' and the value is passed to the rules processor's CheckLibraryComponents in
    ''' InitializeCopyProcessorCommands and again in OnActiveDocumentUpdated.
    ''' </summary>
    Private _copyLibraryComponentsUsingOriginalFileName As Boolean

    Public Property CopyLibraryComponentsUsingOriginalFileName() As Boolean
        Get
            Return _copyLibraryComponentsUsingOriginalFileName
        End Get
        Set(ByVal value As Boolean)
            _copyLibraryComponentsUsingOriginalFileName = value
        End Set
    End Property

    ''' <summary>
    ''' Copied onto the copy processor only when InitializeCopyProcessorCommands creates it.
    ''' </summary>
    Private _clearConfigurationSpecificProperties As Boolean

    Public Property ClearConfigurationSpecificProperties() As Boolean
        Get
            Return _clearConfigurationSpecificProperties
        End Get
        Set(ByVal value As Boolean)
            _clearConfigurationSpecificProperties = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to true; passed to the rules processor as IncludeSuppressedComponents when the copy
    ''' processor is created.
    ''' </summary>
    Private _copySuppressedComponents As Boolean = True

    Public Property CopySuppressedComponents() As Boolean
        Get
            Return _copySuppressedComponents
        End Get
        Set(ByVal value As Boolean)
            _copySuppressedComponents = value
        End Set
    End Property

    ''' <summary>
    ''' When false, OnActiveDocumentUpdated unchecks every component after the rules have run.
    ''' </summary>
    Private _selectComponentsByDefault As Boolean = True

    Public Property SelectComponentsByDefault() As Boolean
        Get
            Return _selectComponentsByDefault
        End Get
        Set(ByVal value As Boolean)
            _selectComponentsByDefault = value
        End Set
    End Property

    ''' <summary>
    ''' Called after a successful copy. It returns without error when there is no container, no
    ''' "Documents" resource, or that resource is not a DocumentCollection.
    ''' </summary>
    Private Sub DisposeDocuments()
        If ResourceContainer Is Nothing Then
            Return
        End If
        If Not ResourceContainer.Resources.Contains("Documents") Then
            Return
        End If
        Dim documents = TryCast(ResourceContainer.Resources("Documents"), DocumentCollection)
        If documents Is Nothing Then
            Return
        End If
        ' Iterates over a snapshot array, because each document is removed from the collection
        ' inside the loop.
        Dim array = documents.ToArray()
        ' loop through the array and dispose all documents
        For Each doc In array
            ' Each document has its changes reset, is removed from the collection, then disposed;
            ' an exception from one document is swallowed, so the remaining documents are still
            ' handled.
            Try
                doc.ResetChanges()
                documents.Remove(doc)
                doc.Dispose()
            Catch e As Exception
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Builds the name generator and then fills the two document-type maps. For an enum value X it
    ''' reads the General settings "XFileNameDefinitionId" and "XDirectoryNameDefinitionId". Each id
    ''' is mapped only if it is non-empty and the generator knows it. A type missing from a map
    ''' therefore means "no definition", and UpdateProposedFileNameAndPath falls back to the
    ''' original name or the bare target folder.
    ''' </summary>
    Protected Overrides Sub Initialize()
        MyBase.Initialize()

        ' Create a filename generator.
        _fileNameGenerator = New FileNameGenerator(ResourceContainer.Profile.FileNameDefinitions, ResourceContainer.Profile.DirectoryNameDefinitions)

        ' Initialize the document mappings.
        Dim fileNameSetting As String
        Dim directoryNameSetting As String
        ' Dictionary.Add throws on a key that is already present, so this loop expects maps that
        ' are still empty.
        For Each docType As DocumentType In [Enum].GetValues(GetType(DocumentType))
            Dim setting = docType.ToString + "FileNameDefinitionId"
            fileNameSetting = ResourceContainer.Profile.Settings.Sections("General").Settings(setting).Value
            directoryNameSetting = docType.ToString + "DirectoryNameDefinitionId"
            ' The variable setting is reused: from here on it holds the directory definition id,
            ' while fileNameSetting holds the file definition id.
            setting = ResourceContainer.Profile.Settings.Sections("General").Settings(directoryNameSetting).Value
            If Not String.IsNullOrEmpty(fileNameSetting) Then
                If _fileNameGenerator.FileNameDefinitionExists(fileNameSetting) Then
                    _documentTypeToFileNameDefinitionIdMap.Add(docType, fileNameSetting)
                End If
            End If
            If Not String.IsNullOrEmpty(setting) Then
                If _fileNameGenerator.DirectoryNameDefinitionExists(setting) Then
                    _documentTypeToDirectoryNameDefinitionIdMap.Add(docType, setting)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs when the active document has finished updating. It enables the copy command and closes
    ''' the loading window that a click shown before the document was ready may have opened. If a
    ''' rules processor exists, it is given the flattened list and the library flag and run from the
    ''' root, and then every proposed name is recomputed.
    ''' </summary>
    Protected Overrides Sub OnActiveDocumentUpdated()
        ' Call the base class.
        MyBase.OnActiveDocumentUpdated()
        ' Get the copy command.
        Dim cmd As ResourceControllerCommand
        If Commands IsNot Nothing Then
            cmd = Commands.Where(Function(c) TypeOf c Is CopyCommand).FirstOrDefault()
            If cmd IsNot Nothing Then
                cmd.CanExecute = True
                CType(cmd, CopyController.CopyCommand).HideLoadingMessage()
            End If
        End If
        ' The rules processor exists only when the profile's mode lists a copy-model-structure
        ' processor.
        If _applyRulesProcessor IsNot Nothing Then
            ' Set the processor's flattened components.
            _applyRulesProcessor.FlattenedComponents = RootComponents
            _applyRulesProcessor.CheckLibraryComponents = CopyLibraryComponentsUsingOriginalFileName
            ' Do we have a root component?
            If RootComponent IsNot Nothing Then
                ' Execute the rules.
                _applyRulesProcessor.Start(ResourceContainer, RootComponent)
                ' update file names
                For Each comp In RootComponents
                    ' Names are recomputed after the rules run, so they reflect the checked and
                    ' library state the rules leave behind.
                    UpdateProposedFileNameAndPath(comp)
                    ' UncheckAllChildComponents also clears the component itself, so every listed
                    ' component ends up unchecked. While _checkLock is held, the property-changed
                    ' handler skips its propagation but still updates names.
                    If Not Me.SelectComponentsByDefault Then
                        UncheckAllChildComponents(comp)
                        UncheckAllParentComponents(comp)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the none-mode command is affected; the other mode commands keep their state.
    ''' </summary>
    Public Sub DisableModeCommands()
        SetModeCommands(False)
    End Sub

    ''' <summary>
    ''' _noneCmd is Nothing until InitializeCommands has run, so calls made before then change
    ''' nothing.
    ''' </summary>
    Private Sub SetModeCommands(ByVal b As Boolean)
        If _noneCmd IsNot Nothing Then
            _noneCmd.CanExecute = b
        End If
    End Sub

    Public Sub EnableModeCommands()
        SetModeCommands(True)
    End Sub

    Private _noneCmd As ResourceController.NoneModeCommand = Nothing
    Private _applyRulesProcessor As ApplyComponentRulesProcessor = Nothing

    ''' <summary>
    ''' Registers five mode-change commands, with only the copy mode command disabled, and keeps the
    ''' none-mode command for Enable/DisableModeCommands. It then adds the commands built from the
    ''' profile's component processors, and finally the close command.
    ''' </summary>
    Protected Overrides Sub InitializeCommands()

        ' Call the base implementation
        MyBase.InitializeCommands()

        ' Initialize the mode change commands
        Dim propertiesCommand = New PropertiesModeCommand(Me)
        Dim propertiesInTableCommand = New PropertiesInTableModeCommand(Me)
        Dim printCommand = New PrintModeCommand(Me)
        Dim copyCommand = New CopyModeCommand(Me)
        Dim noneCommand = New NoneModeCommand(Me)
        propertiesCommand.CanExecute = True
        propertiesInTableCommand.CanExecute = True
        printCommand.CanExecute = True
        copyCommand.CanExecute = False
        noneCommand.CanExecute = True

        ' Add the mode change commands to the list of commands
        ModeChangeCommands.Add(propertiesCommand)
        ModeChangeCommands.Add(propertiesInTableCommand)
        ModeChangeCommands.Add(printCommand)
        ModeChangeCommands.Add(copyCommand)
        ModeChangeCommands.Add(noneCommand)
        ' Store the none mode command reference
        _noneCmd = noneCommand

        ' Initialize the copy processor commands
        InitializeCopyProcessorCommands()

        ' Add the close command.
        Commands.Add(New CloseCommand(Me))

    End Sub

    ''' <summary>
    ''' Builds context-menu commands from the script actions listed under this mode in the profile.
    ''' Each ScriptAction's ScriptActionRef is matched against the Id of a ScriptActionDefinition in
    ''' the profile's script section. A match adds two commands: one general command, and one that
    ''' runs the action on every checked component. References with no match are ignored, and if
    ''' several definitions share an Id, only the first is used.
    ''' </summary>
    Protected Overrides Sub InitializeScriptCommands()

        ' Get the script action definitions.
        Const scriptActionRefString = "ScriptActionRef"
        Const ScriptActionsString = "ScriptActions"
        Const ScriptActionString = "ScriptAction"
        Const ScriptActionDefinitionsString = "ScriptActionDefinitions"
        Const ScriptActionDefinitionString = "ScriptActionDefinition"
        ' Element names are qualified by these schema namespaces; the attributes are unqualified,
        ' which is why they use the empty namespace.
        Const obveVikProfileNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.5.10.0.xsd"
        Const ScriptNamespace = "http://www.solbelia.com/Schemas/Scripting/ScriptHost.1.1.0.xsd"
        Const DefaultNamespace = "" ' The default namespace in the profile does not have a prefix.
        Dim xDocumentManagerModesElementName = XName.Get("DocumentManagerMode", obveVikProfileNamespace)
        Dim xModesElementName = XName.Get("Modes", obveVikProfileNamespace)
        Dim xIdAttributeName = XName.Get("Id", DefaultNamespace)
        Dim xScriptActionsElementName = XName.Get(ScriptActionsString, ScriptNamespace)
        Dim xScriptActionElementName = XName.Get(ScriptActionString, ScriptNamespace)
        Dim xScriptActionDefinitionsElementName = XName.Get(ScriptActionDefinitionsString, ScriptNamespace)
        Dim xScriptActionDefinitionElementName = XName.Get(ScriptActionDefinitionString, ScriptNamespace)
        Dim xScriptActionRefAttributeName = XName.Get(scriptActionRefString, DefaultNamespace)
        ' Get the modes element.
        Dim modesElements As IEnumerable(Of XElement) = ResourceContainer.Profile.DocumentElement.Elements(xModesElementName)
        ' First throws InvalidOperationException if the profile has no Modes element.
        Dim modeElement = modesElements.First
        Dim documentManagerModeElements = modeElement.Elements(xDocumentManagerModesElementName)
        ' The query is deferred, so Count and First below each run it again against the profile.
        Dim copyModeElements = From mode As XElement In documentManagerModeElements
                               Where CStr(mode.Attribute(xIdAttributeName)) = ModeId
                               Select mode
        If copyModeElements.Count > 0 Then
            Dim copyModeElement = copyModeElements.First
            ' read the script actions from the profile
            Dim scriptActionDefinitionElements As IEnumerable(Of XElement) = ResourceContainer.Profile.Script.Elements(xScriptActionDefinitionsElementName)
            Dim scriptActionsElementsQuery = copyModeElement.Elements(xScriptActionsElementName)
            Dim scriptActionsElements = scriptActionsElementsQuery.Elements(xScriptActionElementName)
            ' do we have script actions?
            If scriptActionsElements.Count > 0 Then
                For Each scriptActionElement In scriptActionsElements
                    Dim scriptActionDefinitionElementsQuery = From definitionElement As XElement In scriptActionDefinitionElements.Elements(xScriptActionDefinitionElementName)
                                                              Where CStr(definitionElement.Attribute(xIdAttributeName)) =
                                                                  CStr(scriptActionElement.Attribute(xScriptActionRefAttributeName))
                    ' create a script action command for each definition element
                    If scriptActionDefinitionElementsQuery.Count > 0 Then
                        ' create a general script command
                        ContextMenuCommands.Add(New ExecuteScriptActionCommand(Me, scriptActionDefinitionElementsQuery(0)))
                        ' create a specific script command that runs this script method on all checked components
                        Dim cmd = New ScriptActionForAllCheckedComponentsCommand(Me, scriptActionDefinitionElementsQuery(0))
                        ' Captures the controller's current library flag at the moment the command
                        ' is created.
                        cmd.ExecuteScriptActionToLibraryComponents = ExecuteScriptActionsToLibraryComponents
                        ContextMenuCommands.Add(cmd)
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Collects the parameters this mode offers. Each Parameter under the mode's Parameters element
    ''' gives a ParameterRef, which is resolved against ParameterDefinition elements found at any
    ''' depth under ParameterDefinitions. An entry is added only when the ref is non-empty, a
    ''' definition matches, and both its Name and ParameterPath are non-empty. For example, a ref
    ''' "p1" that matches a definition with Name "N" and a ParameterPath "P" yields one item with Id
    ''' "p1", Name "N" and Path "P".
    ''' </summary>
    Private Function GetCopyModeParameterPaths() As List(Of FindAndReplaceParameterName)

        Const ParameterDefinitionsString = "ParameterDefinitions"
        Const ParameterDefinitionString = "ParameterDefinition"
        Const ParametersString = "Parameters"
        Const ParameterString = "Parameter"
        Const ParameterRefString = "ParameterRef"
        Const NameString = "Name"
        Const ParameterPathString = "ParameterPath"

        Const obveVikProfileNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.5.10.0.xsd"
        Const ParameterNamespace = "http://www.solbelia.com/Schemas/Cad/ParameterDefinition.1.1.0.xsd"
        Const DefaultNamespace = "" ' The default namespace in the profile does not have a prefix.
        Dim xDocumentManagerModesElementName = XName.Get("DocumentManagerMode", obveVikProfileNamespace)
        Dim xModesElementName = XName.Get("Modes", obveVikProfileNamespace)
        Dim xIdAttributeName = XName.Get("Id", DefaultNamespace)
        Dim xParameterDefinitionsElementName = XName.Get(ParameterDefinitionsString, ParameterNamespace)
        Dim xParameterDefinitionElementName = XName.Get(ParameterDefinitionString, ParameterNamespace)
        Dim xParametersElementName = XName.Get(ParametersString, ParameterNamespace)
        Dim xParameterElementName = XName.Get(ParameterString, ParameterNamespace)
        Dim xParameterRefAttributeName = XName.Get(ParameterRefString, DefaultNamespace)
        Dim xParameterNameAttributeName = XName.Get(NameString, DefaultNamespace)
        Dim xParameterPathAttributeName = XName.Get(ParameterPathString, DefaultNamespace)

        Dim parameterPaths = New List(Of FindAndReplaceParameterName)
        ' Get the modes element.
        Dim modesElements As IEnumerable(Of XElement) = ResourceContainer.Profile.DocumentElement.Elements(xModesElementName)
        Dim modeElement = modesElements.First
        Dim documentManagerModeElements = modeElement.Elements(xDocumentManagerModesElementName)
        Dim copyModeElement = From mode As XElement In documentManagerModeElements
                              Where CStr(mode.Attribute(xIdAttributeName)) = ModeId
                              Select mode
        ' Descendants, rather than Elements, also finds definitions nested below the
        ' ParameterDefinitions element.
        Dim parameterDefinitionElements As IEnumerable(Of XElement) = ResourceContainer.Profile.DocumentElement.Elements(xParameterDefinitionsElementName).Descendants(xParameterDefinitionElementName)

        If copyModeElement.Count > 0 Then
            Dim element = copyModeElement.First
            Dim parameterElements = element.Elements(xParametersElementName).Elements(xParameterElementName)
            For Each parameterElement In parameterElements
                Dim parameterId = CStr(parameterElement.Attribute(xParameterRefAttributeName))
                If String.IsNullOrEmpty(parameterId) Then
                    Continue For
                End If
                ' Get the definition for this element.
                Dim definitions = From e In parameterDefinitionElements
                                  Where CStr(e.Attribute(xIdAttributeName)).Equals(parameterId)
                                  Select e
                If definitions.Count > 0 Then
                    Dim definitionElement = definitions.First
                    ' Pick up the parameter name and path.
                    Dim parameterName = CStr(definitionElement.Attribute(xParameterNameAttributeName))
                    Dim parameterPath = CStr(definitionElement.Attribute(xParameterPathAttributeName))
                    ' Add the name to the list.
                    If Not String.IsNullOrEmpty(parameterPath) And Not String.IsNullOrEmpty(parameterName) Then
                        Dim item = New FindAndReplaceParameterName
                        item.Id = parameterId
                        item.Name = parameterName
                        item.Path = parameterPath
                        parameterPaths.Add(item)
                    End If
                End If
            Next
        End If
        Return parameterPaths
    End Function

    ''' <summary>
    ''' For each ComponentProcessor listed under this mode, it finds the
    ''' ComponentProcessorDefinition whose Id equals the ComponentProcessorRef and creates the
    ''' processor through the factory. A copy-model-structure processor is configured and wrapped in
    ''' a CopyCommand; any other processor gets a generic run command. Refs with no matching
    ''' definition are skipped. If several copy processors are listed, _applyRulesProcessor ends up
    ''' as the last one's.
    ''' </summary>
    Private Sub InitializeCopyProcessorCommands()
        Const ComponentProcessorDefinitionsString = "ComponentProcessorDefinitions"
        Const ComponentProcessorDefinitionString = "ComponentProcessorDefinition"
        Const ComponentProcessorsString = "ComponentProcessors"
        Const ComponentProcessorString = "ComponentProcessor"
        Const ComponentProcessorRefString = "ComponentProcessorRef"

        Const obveVikProfileNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.5.10.0.xsd"
        Const profileNamespace = "http://www.solbelia.com/Schemas/Cad/DocumentManager.1.2.0.xsd"
        Const DefaultNamespace = "" ' The default namespace in the profile does not have a prefix.
        Dim xDocumentManagerModesElementName = XName.Get("DocumentManagerMode", obveVikProfileNamespace)
        Dim xModesElementName = XName.Get("Modes", obveVikProfileNamespace)
        Dim xIdAttributeName = XName.Get("Id", DefaultNamespace)
        Dim xDefinitionsElementName = XName.Get(ComponentProcessorDefinitionsString, profileNamespace)
        Dim xDefinitionElementName = XName.Get(ComponentProcessorDefinitionString, profileNamespace)
        Dim xComponentProcessorsElementName = XName.Get(ComponentProcessorsString, profileNamespace)
        Dim xComponentProcessorElementName = XName.Get(ComponentProcessorString, profileNamespace)
        Dim xComponentProcessorRefAttributeName = XName.Get(ComponentProcessorRefString, DefaultNamespace)
        ' Get the modes element.
        Dim modesElements As IEnumerable(Of XElement) = ResourceContainer.Profile.DocumentElement.Elements(xModesElementName)
        Dim modeElement = modesElements.First
        Dim documentManagerModeElements = modeElement.Elements(xDocumentManagerModesElementName)
        Dim copyModeElement = From mode As XElement In documentManagerModeElements
                              Where CStr(mode.Attribute(xIdAttributeName)) = ModeId
                              Select mode

        ' Create the copy processor.
        If copyModeElement.Count > 0 Then
            Dim copyModeElementSet = copyModeElement.First
            Dim componentProcessorElements = copyModeElementSet.Elements(xComponentProcessorsElementName).Elements(xComponentProcessorElementName)
            If componentProcessorElements.Count > 0 Then
                For Each componentProcessorElement In componentProcessorElements
                    Dim processorDefinitionElements = From m As XElement In CType(ResourceContainer.Profile.DocumentElement, XElement).Elements(xDefinitionsElementName).Elements(xDefinitionElementName)
                                                      Where CStr(m.Attribute(xIdAttributeName)) = CStr(componentProcessorElement.Attribute(xComponentProcessorRefAttributeName))
                    If processorDefinitionElements.Count > 0 Then
                        Dim processor = ComponentProcessorFactory.CreateProcessor(processorDefinitionElements.First)
                        Dim copyProcessor = TryCast(processor, Cad.CopyModelStructureProcessor)
                        If copyProcessor IsNot Nothing Then
                            ' Options are copied at creation time, so changing these controller
                            ' properties later does not reach this processor.
                            copyProcessor.ClearConfigurationSpecificProperties = ClearConfigurationSpecificProperties
                            copyProcessor.MessageProcessor = New CopyModeCopyProcessorMessageProcessor
                            copyProcessor.ComponentRulesProcessor.CheckLibraryComponents = CopyLibraryComponentsUsingOriginalFileName
                            ' The processor's own rule step is turned off. The controller runs the
                            ' same ComponentRulesProcessor itself in OnActiveDocumentUpdated,
                            ' against the current flattened list.
                            copyProcessor.ApplyComponentRules = False
                            _applyRulesProcessor = copyProcessor.ComponentRulesProcessor
                            _applyRulesProcessor.IncludeSuppressedComponents = CopySuppressedComponents
                            ' The rules are built from the profile settings XML before the
                            ' processor is first started.
                            copyProcessor.ComponentRulesProcessor.CreateRules(ResourceContainer.Profile.Settings.ToXml)
                            ' Add the copy command.
                            Dim cmd = New CopyCommand(Me, copyProcessor)
                            ' Stays disabled until OnActiveDocumentUpdated enables it; executing
                            ' it while disabled shows the loading window instead.
                            cmd.CanExecute = False
                            Commands.Add(cmd)
                        Else
                            ' It's some other component processor.
                            Commands.Add(New DocumentManagerController.RunComponentProcessorCommand(Me, processor))
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' After termination the generator is gone, so any later naming call that reaches it would
    ''' throw NullReferenceException.
    ''' </summary>
    Public Overrides Sub Terminate()
        MyBase.Terminate()
        ' release the filename generator
        _fileNameGenerator = Nothing
    End Sub

    ''' <summary>
    ''' Runs for each component as it is flattened, so every component gets a proposed name while
    ''' the list is being built, before the rules run.
    ''' </summary>
    Protected Overrides Sub FlatteningComponentCallback(c As Cad.Component)
        MyBase.FlatteningComponentCallback(c)
        UpdateProposedFileNameAndPath(c)
    End Sub

    ''' <summary>
    ''' Adds find-and-replace and the four commands that check or uncheck the parents or children of
    ''' a single selected component.
    ''' </summary>
    Protected Overrides Sub InitializeContextMenuCommands()

        ' Call the base class.
        MyBase.InitializeContextMenuCommands()

        ' Add the find and replace command.
        ContextMenuCommands.Add(New FindAndReplaceParameterValueCommand(Me))

        ContextMenuCommands.Add(New CheckChildComponentsCommand(Me))
        ContextMenuCommands.Add(New UncheckChildComponentsCommand(Me))
        ContextMenuCommands.Add(New CheckParentComponentsCommand(Me))
        ContextMenuCommands.Add(New UncheckParentComponentsCommand(Me))

    End Sub

    ''' <summary>
    ''' Names depend on parameter values and on the checked state, so both events are hooked.
    ''' RemoveComponentEventHandlers must detach exactly the same two handlers.
    ''' </summary>
    Protected Overrides Sub AddComponentEventHandlers(c As Cad.Component)

        MyBase.AddComponentEventHandlers(c)

        AddHandler c.ReferencedDocument.ParameterValues.ParameterValueChanged, AddressOf DocumentParameterValueChangedHandler
        AddHandler c.PropertyChanged, AddressOf ComponentPropertyChangedHandler

    End Sub

    Protected Overrides Sub RemoveComponentEventHandlers(c As Cad.Component)
        MyBase.RemoveComponentEventHandlers(c)
        RemoveHandler c.ReferencedDocument.ParameterValues.ParameterValueChanged, AddressOf DocumentParameterValueChangedHandler
        RemoveHandler c.PropertyChanged, AddressOf ComponentPropertyChangedHandler
    End Sub

    ''' <summary>
    ''' Reacts only to IsChecked. A component whose file does not exist on disk is forced back to
    ''' unchecked and nothing else happens. Checking propagates up to the ancestors and their
    ''' related drawings; unchecking clears only the component's own related drawings. The proposed
    ''' name is then recomputed, because checked state decides between the generated name and the
    ''' original one.
    ''' </summary>
    Private Sub ComponentPropertyChangedHandler(sender As Object, e As ComponentModel.PropertyChangedEventArgs)

        ' get the component.
        Dim c = DirectCast(sender, Cad.Component)

        ' did the checked state change?
        If e.PropertyName = "IsChecked" Then
            ' Verify that the component file exists
            If System.IO.File.Exists(c.ReferencedDocument.FullPath) = False Then
                ComponentProcessor.SetIsChecked(c.Data, False)
                Return
            End If
            If ComponentProcessor.GetIsChecked(c.Data) Then
                DoCheckingRoutine(c)
            Else
                DoUncheckingRoutine(c)
            End If
            ' update the file name
            UpdateProposedFileNameAndPath(c)
        End If

    End Sub

    ''' <summary>
    ''' _doingCheckRoutine and _doingUncheckRoutine stop a routine from re-entering itself when its
    ''' own SetIsChecked calls raise this handler again. _checkLock is held by the bulk check and
    ''' uncheck methods, so the per-component routines do nothing while a bulk change runs.
    ''' </summary>
    Private _doingUncheckRoutine As Boolean = False
    Private _doingCheckRoutine As Boolean = False
    Private _checkLock As Boolean = False
    ''' <summary>
    ''' Created in Initialize and released in Terminate; every generated name or directory comes
    ''' from here.
    ''' </summary>
    Private _fileNameGenerator As FileNameGenerator
    ''' <summary>
    ''' Filled in Initialize with only those document types whose configured definition id exists in
    ''' the generator.
    ''' </summary>
    Private _documentTypeToFileNameDefinitionIdMap As New Dictionary(Of DocumentType, String)
    Private _documentTypeToDirectoryNameDefinitionIdMap As New Dictionary(Of DocumentType, String)

    ''' <summary>
    ''' Walks from the component itself up to the root. At each level it checks the component and
    ''' its related drawings. For example, checking part P inside subassembly S inside root R checks
    ''' P, S and R together with the related drawings of each. Nested handler calls caused by these
    ''' changes return early because of the flag, but they still update names.
    ''' </summary>
    Private Sub DoCheckingRoutine(ByVal component As Cad.Component)
        If _doingCheckRoutine Then
            Return
        End If
        If _checkLock Then
            Return
        End If
        Try
            _doingCheckRoutine = True
            ' check the ancestors of this component.
            Dim parent = component
            ' The loop starts at the component itself, so it is checked too, not only its
            ' ancestors.
            Do Until (parent Is Nothing)
                ' check this component
                ComponentProcessor.SetIsChecked(parent.Data, True)
                ' check all siblings
                Dim siblings = From c2 In RootComponents
                               Where c2.ParentComponent Is parent And
                                    (c2.Type And ComponentType.RelatedDocument) = ComponentType.RelatedDocument
                For Each sibling In siblings
                    ComponentProcessor.SetIsChecked(sibling.Data, True)
                Next
                ' Get the parent component.
                parent = parent.ParentComponent
            Loop
        Catch ex As Exception
        Finally
            ' The flag is cleared in Finally even when an exception is swallowed, so later checks
            ' still run.
            _doingCheckRoutine = False
        End Try
    End Sub

    ''' <summary>
    ''' Checks every ancestor and their related drawings, but not the component itself. The lock
    ''' makes handler calls caused along the way skip their own propagation.
    ''' </summary>
    Private Sub CheckAllParentComponents(component As Cad.Component)
        If _checkLock Then
            Return
        End If
        Try
            _checkLock = True
            SetIsCheckedAllParents(component, True)
        Catch ex As Exception
        Finally
            _checkLock = False
        End Try
    End Sub

    ''' <summary>
    ''' Unchecks every ancestor and their related drawings but leaves the component itself
    ''' unchanged.
    ''' </summary>
    Private Sub UncheckAllParentComponents(component As Cad.Component)
        If _checkLock Then
            Return
        End If
        Try
            _checkLock = True
            SetIsCheckedAllParents(component, False)
        Catch ex As Exception
        Finally
            _checkLock = False
        End Try
    End Sub

    ''' <summary>
    ''' Sets the component and its related drawings, then recurses into each child. Each child is
    ''' therefore set twice, once in the loop and once at the start of its own call. Setting the
    ''' same value again gives the same state, and the recursion is as deep as the tree.
    ''' </summary>
    Private Sub SetIsCheckedAllChildren(component As Cad.Component, value As Boolean)
        ComponentProcessor.SetIsChecked(component.Data, value)
        SetIsCheckedRelatedDrawings(component, value)
        For Each child In component.ChildComponents
            ComponentProcessor.SetIsChecked(child.Data, value)
            SetIsCheckedRelatedDrawings(child, value)
            SetIsCheckedAllChildren(child, value)
        Next
    End Sub

    ''' <summary>
    ''' A related drawing is a flattened component whose ParentComponent is this component and whose
    ''' Type flags include RelatedDocument. Type is a bit set, hence the And mask test instead of an
    ''' equality test.
    ''' </summary>
    Private Sub SetIsCheckedRelatedDrawings(component As Cad.Component, value As Boolean)
        ' get all related components at root level
        Dim relatedDrawings = From c In RootComponents
                                   Where c.ParentComponent Is component And
                                   (c.Type And ComponentType.RelatedDocument) = ComponentType.RelatedDocument
        For Each c In relatedDrawings
            ComponentProcessor.SetIsChecked(c.Data, value)
        Next
    End Sub

    ''' <summary>
    ''' Starts at the parent, so the component passed in is left as it is.
    ''' </summary>
    Private Sub SetIsCheckedAllParents(component As Cad.Component, value As Boolean)
        Dim parent = component.ParentComponent
        Do Until parent Is Nothing
            ComponentProcessor.SetIsChecked(parent.Data, value)
            SetIsCheckedRelatedDrawings(parent, value)
            parent = parent.ParentComponent
        Loop
    End Sub

    ''' <summary>
    ''' Checks the component, all its descendants and every related drawing of each, with handler
    ''' propagation suppressed by the lock.
    ''' </summary>
    Private Sub CheckAllChildComponents(component As Cad.Component)
        If _checkLock Then
            Return
        End If
        Try
            _checkLock = True
            SetIsCheckedAllChildren(component, True)
        Catch ex As Exception
        Finally
            _checkLock = False
        End Try
    End Sub

    ''' <summary>
    ''' Unchecks the component, all its descendants and their related drawings, with handler
    ''' propagation suppressed by the lock.
    ''' </summary>
    Private Sub UncheckAllChildComponents(component As Cad.Component)
        If _checkLock Then
            Return
        End If
        Try
            _checkLock = True
            SetIsCheckedAllChildren(component, False)
        Catch ex As Exception
        Finally
            _checkLock = False
        End Try
    End Sub

    ''' <summary>
    ''' Unchecks only the component's direct related drawings; its children and ancestors keep their
    ''' state.
    ''' </summary>
    Private Sub DoUncheckingRoutine(ByVal component As Cad.Component)
        If _doingUncheckRoutine Then
            Return
        End If
        If _checkLock Then
            Return
        End If
        Try
            _doingUncheckRoutine = True
            Dim descendants = From c In RootComponents
                             Where c.ParentComponent Is component And
                             (c.Type And ComponentType.RelatedDocument) = ComponentType.RelatedDocument
            For Each c In descendants
                ComponentProcessor.SetIsChecked(c.Data, False)
            Next
        Catch ex As Exception
        Finally
            _doingUncheckRoutine = False
        End Try
    End Sub

    Private Function GetRelatedDrawings(c As Cad.Component) As Cad.Component()
        Dim relatedDrawings = From m In RootComponents
                              Where m.ParentComponent Is c And
                              (m.Type And ComponentType.RelatedDocument) = ComponentType.RelatedDocument
        Dim result = New List(Of Cad.Component)
        For Each e In relatedDrawings
            result.Add(e)
        Next
        Return result.ToArray
    End Function

    ''' <summary>
    ''' The sender is the document's parameter dictionary. Every flattened component that references
    ''' that same document instance is renamed, so a document used in several places gets all of its
    ''' entries updated.
    ''' </summary>
    Private Sub DocumentParameterValueChangedHandler(sender As Object, e As ParameterValueChangedEventArgs)
        ' update the file name
        ' Get the related component.
        Dim d = DirectCast(sender, ParameterDictionary).Document
        Dim components = From c In RootComponents
                         Where c.ReferencedDocument Is d
                         Select c
        For Each component In components
            UpdateProposedFileNameAndPath(component)
        Next
    End Sub

    ''' <summary>
    ''' Computes and stores the proposed name and directory for one component, then for its related
    ''' drawings and all its descendants. Cut-list items get an empty name and their directory is
    ''' not touched. Checked components with a mapped definition get a generated name, or their
    ''' original name when they are library components and the library option is on. Everything else
    ''' keeps its original file name. The directory is TargetFolder plus any generated subfolder
    ''' when checked, and empty when unchecked. Example: TargetFolder "C:\Out" with generated
    ''' subfolder "Parts" gives "C:\Out\Parts".
    ''' </summary>
    Private Sub UpdateProposedFileNameAndPath(c As Cad.Component)
        ' Update all the proposed file names and paths.
        If (c.Type And ComponentType.CutListItem) = ComponentType.CutListItem Then
            CopyModelStructureProcessor.SetProposedNewFileName(c.Data, String.Empty)
        Else
            Dim proposedFileName = String.Empty
            Dim proposedDirectoryName = String.Empty
            Dim d = c.ReferencedDocument
            ' first test the file name
            If ComponentProcessor.GetIsChecked(c.Data) And _documentTypeToFileNameDefinitionIdMap.ContainsKey(c.ReferencedDocument.Type) Then
                Dim fileNameId = _documentTypeToFileNameDefinitionIdMap(c.ReferencedDocument.Type)
                ' Get the proposed name
                Dim isLibraryComponent As Boolean = ComponentProcessor.GetIsLibraryComponent(c.Data)
                If isLibraryComponent Then
                    ' do we use the original file name?
                    If CopyLibraryComponentsUsingOriginalFileName Then
                        proposedFileName = d.FileName
                    Else
                        proposedFileName = _fileNameGenerator.GetProposedFileNameFor(c, fileNameId)
                    End If
                Else
                    proposedFileName = _fileNameGenerator.GetProposedFileNameFor(c, fileNameId)
                End If
            Else
                ' An unchecked component, or one whose type has no file-name definition, keeps its
                ' current file name.
                proposedFileName = d.FileName
            End If
            ' now test the folder
            If ComponentProcessor.GetIsChecked(c.Data) And _documentTypeToDirectoryNameDefinitionIdMap.ContainsKey(c.ReferencedDocument.Type) Then
                Dim directory = _documentTypeToDirectoryNameDefinitionIdMap(c.ReferencedDocument.Type)
                proposedDirectoryName = _fileNameGenerator.GetProposedDirectoryNameFor(c, directory)
                ' An empty generated subfolder means the file goes straight into the target
                ' folder.
                If proposedDirectoryName = String.Empty Then
                    proposedDirectoryName = TargetFolder
                Else
                    proposedDirectoryName = TargetFolder + Path.DirectorySeparatorChar + proposedDirectoryName
                End If
            Else
                ' A checked component whose type has no directory definition goes straight into
                ' the target folder; an unchecked one gets an empty directory.
                If ComponentProcessor.GetIsChecked(c.Data) Then
                    proposedDirectoryName = TargetFolder
                Else
                    proposedDirectoryName = String.Empty
                End If
            End If

            ' If the name is empty, we may be dealing with a related drawing whose name was wiped.
            ' In this case, use the naming definition of the parent.
            If String.IsNullOrEmpty(proposedFileName) Then
                If (c.Type And ComponentType.RelatedDocument) = ComponentType.RelatedDocument Then
                    ' use the name that we'd use the parent.
                    If c.ParentComponent IsNot Nothing Then
                        ' Indexing the map directly requires the parent's document type to have a
                        ' file-name definition.
                        Dim parentFileNameDefinitionId = _documentTypeToFileNameDefinitionIdMap(c.ParentComponent.ReferencedDocument.Type)
                        proposedFileName = _fileNameGenerator.GetProposedFileNameFor(c.ParentComponent, parentFileNameDefinitionId)
                        ' wipe the extension of the proposed file name.
                        proposedFileName = Path.GetFileNameWithoutExtension(proposedFileName)
                        ' use the extension of the related drawing
                        Dim extension = Path.GetExtension(d.FileName)
                        proposedFileName = proposedFileName + extension
                        ' get the proposed directory name
                        If _documentTypeToDirectoryNameDefinitionIdMap.ContainsKey(c.ParentComponent.ReferencedDocument.Type) Then
                            Dim parentdirectoryNameDefinitionId = _documentTypeToDirectoryNameDefinitionIdMap(c.ParentComponent.ReferencedDocument.Type)
                            proposedDirectoryName = _fileNameGenerator.GetProposedDirectoryNameFor(c.ParentComponent, parentdirectoryNameDefinitionId)
                        Else
                            proposedDirectoryName = String.Empty
                        End If
                        If proposedDirectoryName = String.Empty Then
                            proposedDirectoryName = TargetFolder
                        Else
                            proposedDirectoryName = TargetFolder + Path.DirectorySeparatorChar + proposedDirectoryName
                        End If
                    End If
                End If
            End If
            ' Removes one trailing separator. For example, TargetFolder "C:\Out\" with no
            ' generated subfolder becomes "C:\Out".
            If Not String.IsNullOrEmpty(proposedDirectoryName) Then
                If proposedDirectoryName.EndsWith(Path.DirectorySeparatorChar) Then
                    proposedDirectoryName = proposedDirectoryName.Substring(0, proposedDirectoryName.Length - 1)
                End If
            End If
            ' Set the component data.
            CopyModelStructureProcessor.SetProposedNewFileName(c.Data, proposedFileName)
            CopyModelStructureProcessor.SetProposedNewDirectoryName(c.Data, proposedDirectoryName)
            ' Update the related documents.
            Dim relatedComponents = From rc In RootComponents
                                    Where (rc.Type And ComponentType.RelatedDocument) = ComponentType.RelatedDocument And
                                    rc.ParentComponent Is c
                                    Select rc
            For Each relatedComponent In relatedComponents
                UpdateProposedFileNameAndPath(relatedComponent)
            Next

            ' Update the children when target folder changes.
            ' It makes more sense that root level components will
            ' change their folder, and child components will 
            ' retain the relative directory path along with the
            ' target folder.

            ' Create a list of all children.
            Dim allChildComponents As New List(Of Cad.Component)

            ' Descendants are recomputed so that a change here, such as a new TargetFolder or
            ' checked state, reaches them. Each nested call gathers and recomputes its own
            ' descendants again, so deeper components are recomputed several times for one call on
            ' the root.
            GetAllChildComponents(c, allChildComponents)

            ' Update the components in the list.
            For Each item As Cad.Component In allChildComponents
                UpdateProposedFileNameAndPath(item)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Depth-first collection of a component's descendants, found by scanning the flat list for
    ''' matching ParentComponent references. Related drawings are left out because the caller
    ''' updates them through their parent.
    ''' </summary>
    Private Sub GetAllChildComponents(parentComponent As Cad.Component, ByRef result As List(Of Cad.Component))
        For Each c In RootComponents
            If c.ParentComponent Is parentComponent Then
                If (c.Type And ComponentType.RelatedDocument) = ComponentType.RelatedDocument Then
                    Continue For
                End If
                ' Is this component already in the collection?
                If result.Contains(c) Then
                    Return
                End If
                ' Add the component to the collection.
                result.Add(c)
                ' Update this component's data.
                GetAllChildComponents(c, result)
            End If
        Next
    End Sub

#Region "Inner Classes"
    ''' <summary>
    ''' Answers the copy processor's questions. Only TargetFilesExist is handled; for any other
    ''' event the response is left unchanged. The user sees a Yes/No prompt with the default button
    ''' on No, and the answer is returned in response.Argument.
    ''' </summary>
    Public Class CopyModeCopyProcessorMessageProcessor
        Implements ICopyModelScructureProcessorMessageProcessor

        Public Sub ProcessMessage(message As CopyModelStructureProcessorMessage, ByRef response As CopyModelStructureProcessorMessageResponse) Implements ICopyModelScructureProcessorMessageProcessor.ProcessMessage
            Select Case message.ProcessorEvent
                Case CopyModelStructureProcessorEvent.TargetFilesExist
                    Dim builder As New Text.StringBuilder
                    Dim existingFiles = DirectCast(message.Data, List(Of String))
                    Dim sortedFiles = existingFiles.OrderBy(Function(f) f)
                    Dim header = String.Format("Target folders contain {0} existing files. Do you want to continue copy operation and overwrite the files?", existingFiles.Count)
                    builder.AppendLine(header)
                    builder.AppendLine()
                    ' Show at most this many file names.
                    Dim maxFileCount = 20
                    ' Caps the listing at 20 names. For 25 existing files, lastIndex becomes 19,
                    ' so 20 sorted names are listed followed by "...". For 3 files it is 2, and
                    ' for none it is -1, so the loop does not run.
                    Dim lastIndex = existingFiles.Count - 1
                    If existingFiles.Count > maxFileCount Then
                        lastIndex = maxFileCount - 1
                    End If
                    For i = 0 To lastIndex
                        builder.AppendLine(sortedFiles(i))
                    Next
                    If existingFiles.Count > maxFileCount Then
                        builder.AppendLine("...")
                    End If
                    Dim messageText = builder.ToString
                    Dim buttons = System.Windows.MessageBoxButton.YesNo
                    ' Anything other than Yes, including closing the box, counts as No and sets
                    ' Argument to False.
                    Dim result = System.Windows.MessageBox.Show(messageText, "Warning", buttons, System.Windows.MessageBoxImage.Question, System.Windows.MessageBoxResult.No)
                    Select Case result
                        Case System.Windows.MessageBoxResult.Yes
                            response.Argument = True
                        Case Else
                            response.Argument = False
                    End Select
            End Select
        End Sub

    End Class

    ''' <summary>
    ''' Runs the copy processor and also serves as its helper, so the processor calls back here to
    ''' close documents, switch modes and finish saving.
    ''' </summary>
    Public Class CopyCommand
        Inherits RunComponentProcessorCommand
        Implements ICopyModelScructureProcessorHelper

        Private _isLoadingMessage As Boolean
        Private _loadingWindow As LoadingWindow

        Friend Sub New(controller As ResourceController, processor As CopyModelStructureProcessor)
            MyBase.New(controller, processor)
        End Sub

        ''' <summary>
        ''' Called from OnActiveDocumentUpdated; does nothing when no loading window is open.
        ''' </summary>
        Public Sub HideLoadingMessage()
            If _loadingWindow Is Nothing Then
                Return
            End If
            _loadingWindow.Close()
            _loadingWindow = Nothing
        End Sub

        ''' <summary>
        ''' Opens at most one topmost, centred loading window, which stays open until
        ''' HideLoadingMessage closes it.
        ''' </summary>
        Private Sub ShowLoadingMessage()
            If _loadingWindow IsNot Nothing Then
                Return
            End If
            _loadingWindow = New LoadingWindow
            _loadingWindow.Topmost = True
            _loadingWindow.WindowStartupLocation = Windows.WindowStartupLocation.CenterScreen
            _loadingWindow.Show()
        End Sub

        ''' <summary>
        ''' While disabled, execution only shows the loading window, which stays until the document
        ''' has loaded. When enabled, it needs a root component and then wires the processor to this
        ''' helper, the flattened list and the target folder before running it. A processor
        ''' exception is shown with its related messages. Only a NoErrors result switches to the
        ''' none mode, optionally reopens the copied root document, disposes the loaded documents
        ''' and reports completion.
        ''' </summary>
        Protected Overrides Sub DoExecute(parameter As Object)

            If Me.CanExecute Then
                If DirectCast(Controller, CopyController).RootComponent Is Nothing Then
                    Dim message As New MessageBox()
                    message.Header = "No document selected."
                    message.ShowDialog()
                    Return
                End If

                ' Get the processor.
                Dim processor = DirectCast(Me.Processor, CopyModelStructureProcessor)
                ' Set the helper.
                processor.Helper = Me
                ' Set the flattened components.
                processor.FlattenedComponents = DirectCast(Controller, CopyController).RootComponents
                ' Set the target folder.
                processor.TargetFolderPath = DirectCast(Controller, CopyController).TargetFolder
                ' Pick up whether to save referenced files.
                Dim saveReferencedFiles = DirectCast(Controller, CopyController).SaveReferencedFiles
                ' The save flag is read before the copy runs, so it is the value used when the
                ' copied root document is reopened.
                Try
                    ' Execute the processor.
                    MyBase.DoExecute(parameter)
                Catch ex As CopyModelStructureProcessorException
                    ' Notify the user.
                    Dim message As New MessageBox()
                    Dim m = ex.Message
                    Dim builder As New Text.StringBuilder
                    For Each child In ex.RelatedExceptions
                        builder.AppendLine(child.Message)
                    Next
                    message.Header = m
                    message.Message = builder.ToString
                    message.ShowDialog()
                Catch ex As Exception
                    ' debug
                    Throw ex
                End Try
                ' Notify the user of success.
                If ComponentProcessor.GetResult(processor) = ComponentProcessorResult.NoErrors Then
                    Dim path = processor.DestinationRootDocumentPath
                    If DirectCast(Controller, CopyController).OpenTargetModelAfterCopy Then
                        ' load the model for repairs.
                        Controller.ResourceContainer.SetApplicationModeAndOpenDocument("SolbeLia.ObveVik.NoneMode", path, saveReferencedFiles)
                    Else
                        Controller.ResourceContainer.SetApplicationMode("SolbeLia.ObveVik.NoneMode")
                    End If
                    ' Runs after the mode switch; it resets, removes and disposes every document
                    ' still in the controller's collection.
                    DirectCast(Controller, CopyController).DisposeDocuments()
                    Dim message As New MessageBox()
                    message.Header = "Copy complete."
                    message.ShowDialog()
                End If
            Else
                ' Show the loading message until the command can execute.
                If _loadingWindow Is Nothing Then
                    ShowLoadingMessage()
                End If
            End If

        End Sub

        ''' <summary>
        ''' Leaves copy mode for the none mode and closes the document at the given path through the
        ''' resource container.
        ''' </summary>
        Public Sub CloseDocument(path As String, saveChanges As Boolean) Implements ICopyModelScructureProcessorHelper.CloseDocument
            Controller.ResourceContainer.SetApplicationModeAndCloseDocument("SolbeLia.ObveVik.NoneMode", path)
        End Sub

        Public Function GetOpenDocumentAfterCopySetting() As Boolean Implements ICopyModelScructureProcessorHelper.GetOpenDocumentAfterCopySetting

        End Function

        Public Sub OpenDocument(path As String) Implements ICopyModelScructureProcessorHelper.OpenDocument

        End Sub

        ''' <summary>
        ''' For each copied document whose destination file exists, skipping virtual documents and
        ''' any entry whose context is not Copy, it looks up the document by destination path in the
        ''' Documents collection. It then opens it, marks it for saving, saves it and closes it
        ''' without saving again.
        ''' </summary>
        Public Sub OnCopyComplete(info As CopyInfo) Implements ICopyModelScructureProcessorHelper.OnCopyComplete
            ' Update the documents.
            Dim documents = DirectCast(Controller.ResourceContainer.Resources("Documents"), DocumentCollection)
            For Each x In info.Documents
                ' Does the destination path exist?
                If File.Exists(x.DestinationPath) Then
                    If x.Type = DocumentInfoType.VirtualDocument Then
                        Continue For
                    End If
                    If x.Context = DocumentInfoContext.Copy Then
                        Dim doc = documents(x.DestinationPath)
                        ' Open the document.
                        doc.Open()
                        doc.SetSaveFlag()
                        ' Save the document.
                        doc.SaveWithOptions(True, True, False)
                        ' Close the document.
                        doc.Close(False)
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Forwards the processor's mode request to the resource container.
        ''' </summary>
        Public Sub SetApplicationMode(modeKey As String) Implements ICopyModelScructureProcessorHelper.SetApplicationMode
            ' Set the application mode.
            Controller.ResourceContainer.SetApplicationMode(modeKey)
        End Sub

    End Class
    ''' <summary>
    ''' Always enabled; after the base close it switches the controller to the none mode.
    ''' </summary>
    Private Class CloseCommand
        Inherits ResourceController.CloseCommand
        ' Methods
        Friend Sub New(controller As ResourceController)
            MyBase.New(controller)
        End Sub

        Protected Overrides Function VerifyCanExecute(parameter As Object) As Boolean
            Return True
        End Function

        Protected Overrides Sub DoExecute(parameter As Object)
            MyBase.DoExecute(parameter)
            Me.Controller.ChangeModeTo("SolbeLia.ObveVik.NoneMode")
        End Sub

    End Class

    ''' <summary>
    ''' Enabled whenever the base command says so; it defines no action of its own.
    ''' </summary>
    Public Class CheckComponentsCommand
        Inherits ResourceControllerCommand
        ' Methods
        Friend Sub New(controller As ResourceController)
            MyBase.New(controller, "Check Components", "Check selected components", Nothing)
        End Sub

        Protected Overrides Function VerifyCanExecute(parameter As Object) As Boolean
            Return MyBase.VerifyCanExecute(parameter)
        End Function

    End Class

    ''' <summary>
    ''' Base for the context-menu commands that act on one selected component. It is enabled only
    ''' when exactly one component is selected. Execution checks the selection again and calls
    ''' DoAction only for a Cad.Component, so subclasses can assume a non-null component.
    ''' </summary>
    Public MustInherit Class SingleComponentActionCommandBase
        Inherits ResourceControllerCommand

        Public Sub New(controller As ResourceController, header As String, tooltip As String)
            MyBase.New(controller, header, tooltip, Nothing)
        End Sub

        Protected Overrides Function VerifyCanExecute(parameter As Object) As Boolean
            Dim c = DirectCast(Controller, CopyController)
            If c.SelectedComponents.Count <> 1 Then
                Return False
            End If
            Return True
        End Function


        Protected Overrides Sub DoExecute(parameter As Object)
            MyBase.DoExecute(parameter)
            Dim c = DirectCast(Controller, CopyController)
            ' are we selected?
            If c.SelectedComponents.Count = 0 Then
                Return
            End If
            Dim comp = TryCast(c.SelectedComponents(0), Cad.Component)
            If comp IsNot Nothing Then
                DoAction(comp)
            End If
        End Sub

        Public MustOverride Sub DoAction(ByVal component As Cad.Component)

    End Class

    ''' <summary>
    ''' Leaves the selected component itself unchanged; only its ancestors and their related
    ''' drawings are checked.
    ''' </summary>
    Public Class CheckParentComponentsCommand
        Inherits SingleComponentActionCommandBase

        Public Sub New(controller As ResourceController)
            MyBase.New(controller, "Check Parents", "Checks all parent components of the selected component.")
        End Sub

        Public Overrides Sub DoAction(component As Cad.Component)
            Dim c = DirectCast(Controller, CopyController)
            c.CheckAllParentComponents(component)
        End Sub

    End Class

    ''' <summary>
    ''' Leaves the selected component itself unchanged; only its ancestors and their related
    ''' drawings are unchecked.
    ''' </summary>
    Public Class UncheckParentComponentsCommand
        Inherits SingleComponentActionCommandBase

        Public Sub New(controller As ResourceController)
            MyBase.New(controller, "Uncheck Parents", "Unchecks all parent components of the selected component.")
        End Sub

        Public Overrides Sub DoAction(component As Cad.Component)
            Dim c = DirectCast(Controller, CopyController)
            c.UncheckAllParentComponents(component)
        End Sub

    End Class

    ''' <summary>
    ''' Checks the selected component, every descendant and all their related drawings.
    ''' </summary>
    Public Class CheckChildComponentsCommand
        Inherits SingleComponentActionCommandBase

        Public Sub New(controller As ResourceController)
            MyBase.New(controller, "Check Children", "Checks all child components of the selected component.")
        End Sub

        Public Overrides Sub DoAction(component As Cad.Component)
            Dim c = DirectCast(Controller, CopyController)
            c.CheckAllChildComponents(component)
        End Sub

    End Class
    ''' <summary>
    ''' Unchecks the selected component, every descendant and all their related drawings.
    ''' </summary>
    Public Class UncheckChildComponentsCommand
        Inherits SingleComponentActionCommandBase

        Public Sub New(controller As ResourceController)
            MyBase.New(controller, "Uncheck Children", "Unchecks all child components of the selected component.")
        End Sub

        Public Overrides Sub DoAction(component As Cad.Component)
            Dim c = DirectCast(Controller, CopyController)
            c.UncheckAllChildComponents(component)
        End Sub

    End Class

    ''' <summary>
    ''' Always enabled, whatever the selection.
    ''' </summary>
    Public Class FindAndReplaceParameterValueCommand
        Inherits ResourceControllerCommand

        ' Methods
        Friend Sub New(controller As ResourceController)
            MyBase.New(controller, "Find & Replace (for all checked components)", "Finds and replaces an parameter value for all checked components.", Nothing)
        End Sub

        Protected Overrides Function VerifyCanExecute(parameter As Object) As Boolean
            Return True
        End Function

    End Class

    Partial Public Class ScriptActionForAllCheckedComponentsCommand
        Inherits ResourceControllerCommand

        ''' <summary>
        ''' The script action definition element whose ScriptMethodName attribute is written to the
        ''' trace when the command runs.
        ''' </summary>
        Private _scriptActionDefinitionElement As XElement
        Private _invoker As ScriptInvoker
        Private _processor As ScriptResultForAllCheckedComponentsProcessor

        Protected Overrides Function VerifyCanExecute(parameter As Object) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Copies the library flag onto the processor on every run, so the latest value of this
        ''' command's property applies. It writes the script method name to the trace listeners and
        ''' then starts the processor from the controller's root component.
        ''' </summary>
        Protected Overrides Sub DoExecute(parameter As Object)
            Const ScriptMethodNameString = "ScriptMethodName"
            Const DefaultNamespace = "" ' The default namespace in the profile does not have a prefix.
            Dim xScriptMethodNameAttributeName = XName.Get(ScriptMethodNameString, DefaultNamespace)
            MyBase.DoExecute(parameter)
            _processor.ExecuteScriptActionToLibraryComponents = ExecuteScriptActionToLibraryComponents
            Trace.WriteLine("Running script method " + CStr(_scriptActionDefinitionElement.Attribute(xScriptMethodNameAttributeName)))
            _processor.Start(Controller.ResourceContainer, DirectCast(Controller, CopyController).RootComponent)
        End Sub

        ''' <summary>
        ''' Set by InitializeScriptCommands from the controller's option when the command is
        ''' created.
        ''' </summary>
        Private _executeScriptActionToLibraryComponents As Boolean

        Public Property ExecuteScriptActionToLibraryComponents() As Boolean
            Get
                Return _executeScriptActionToLibraryComponents
            End Get
            Set(ByVal value As Boolean)
                _executeScriptActionToLibraryComponents = value
            End Set
        End Property
    End Class


#End Region

End Class
