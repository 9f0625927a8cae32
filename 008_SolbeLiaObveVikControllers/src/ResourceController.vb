' Coordinates one application mode over shared resources taken from a ResourceContainer:
' documents, selections, the active document, number generators and the script host. Setting the
' IsActivated dependency property calls Activate or Disactivate. The first activation runs
' Initialize, which builds the command collections, compiles the script, captures the shared
' services and maps parameter paths to script invokers. WithEvents fields tie changes in the
' active document, the selection and parameter values to handlers that reset state, flag read-only
' selections or run scripts. The command classes in the partial files call the protected commit,
' reset and clear helpers. Terminate rolls everything back and releases all references.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Linq
Imports System.Windows
Imports System.Windows.Threading

Imports SolbeLia.ObveVik.Resources
Imports SolbeLia.Scripting
Imports SolbeLia.Wpf

''' <summary>
''' Derives from ThreadSafeDependencyObject, so IsActivated and IsPinned are dependency properties.
''' It also exposes a command sink through ICommandTarget.
''' </summary>
Public Class ResourceController
  Inherits ThreadSafeDependencyObject
  Implements ICommandTarget

#Region "Constructors"

  Protected Sub New(ByVal modeId As String)
    _modeId = modeId
  End Sub

  ''' <summary>
  ''' The public constructor stores the container only. Nothing is read from it until the first
  ''' activation triggers Initialize.
  ''' </summary>
  Public Sub New(ByVal resources As ResourceContainer, ByVal modeId As String)
    Me.New(modeId)
    _resourceContainer = resources
  End Sub

#End Region

#Region "Properties"

#Region "SpecialAttributeDefinitions"

  ' Defines additional document attributes to be set when the apply command is issued.
  Private _specialAttributeDefinitions As String = String.Empty

  ''' <summary>
  ''' A raw "NAME=value; NAME=value" string. ApplyCommand parses it with GetSpecialAttributeMap only
  ''' when it is not empty.
  ''' </summary>
  Public Property SpecialAttributeDefinitions() As String
    Get
      Return _specialAttributeDefinitions
    End Get
    Set(ByVal value As String)
      _specialAttributeDefinitions = value
    End Set
  End Property

#Region "GetSpecialAttributeMap"

' Parses the special attribute definitions to get the special attribute map
' Parameters: definitions, e.g. "OPERATION0=Product; DEPARTMENT=Design; DEPARTMENT1=Assembly"
Public Function GetSpecialAttributeMap(definitions As String) As Dictionary(Of String, String)
  ' For example, "A=1;;B=2=3; A=4; C=" gives {A: 4}. The empty entry and "B=2=3" do not split into
  ' exactly two tokens. "C=" has an empty value after trimming. The later A overwrites the earlier
  ' one. Passing Nothing would fail at the Split call.
  Dim map As Dictionary(Of String, String) = New Dictionary(Of String, String)
  Dim pairs As String() = definitions.Split(New Char() {";"c})
  Dim pair As String
  Dim pairTokens As String()
  Dim name As String, value As String
  For Each pair In pairs
    pairTokens = pair.Split(New Char() {"="c})
    ' Handle (ignore, cf. think positive) the case where a pair is malformed
    If pairTokens.Count <> 2 Then Continue For
    name = pairTokens(0).Trim()
    value = pairTokens(1).Trim()
    If String.IsNullOrEmpty(name) Or String.IsNullOrEmpty(value) Then Continue For
    If map.ContainsKey(name) Then
      map(name) = value
    Else
      map.Add(name, value)
    End If
  Next
  Return map
End Function

#End Region

#End Region

#Region "ModeId"

  Private _modeId As String

  Public ReadOnly Property ModeId() As String
    Get
      Return _modeId
    End Get
  End Property

#End Region

#Region "Commands"

  ''' <summary>
  ''' Each collection is filled by InitializeCommands or by subclasses, and each is disposed and set
  ''' to Nothing in Terminate.
  ''' </summary>
  Private _commands As New ResourceControllerCommandCollection()

  Public ReadOnly Property Commands() As ResourceControllerCommandCollection
    Get
      Return _commands
    End Get
  End Property

  Private _modeChangeCommands As New ResourceControllerCommandCollection()

  Public ReadOnly Property ModeChangeCommands() As ResourceControllerCommandCollection
    Get
      Return _modeChangeCommands
    End Get
  End Property

  Private _profileCommands As New ResourceControllerCommandCollection()

  Public ReadOnly Property ProfileCommands() As ResourceControllerCommandCollection
    Get
      Return _profileCommands
    End Get
  End Property

  Private _documentCommands As New ResourceControllerCommandCollection

  Public ReadOnly Property DocumentCommands() As ResourceControllerCommandCollection
    Get
      Return _documentCommands
    End Get
  End Property

  Private _modeSpecificCommands As New ResourceControllerCommandCollection

  Public ReadOnly Property ModeSpecificCommands() As ResourceControllerCommandCollection
    Get
      Return _modeSpecificCommands
    End Get
  End Property

  Private _macroCommands As New ResourceControllerCommandCollection

  Public ReadOnly Property MacroCommands() As ResourceControllerCommandCollection
    Get
      Return _macroCommands
    End Get
  End Property
#End Region

#Region "IsPinned"

  Public Shared ReadOnly IsPinnedProperty As DependencyProperty = _
   DependencyProperty.Register("IsPinned", GetType(Boolean), GetType(ResourceController), New FrameworkPropertyMetadata(False))

  Public Property IsPinned() As Boolean
    Get
      Return CBool(GetValue(IsPinnedProperty))
    End Get
    Set(ByVal value As Boolean)
      SetValue(IsPinnedProperty, value)
    End Set
  End Property

#End Region

#Region "ResourceContainer"

  Private _resourceContainer As ResourceContainer

  Public ReadOnly Property ResourceContainer() As ResourceContainer
    Get
      Return _resourceContainer
    End Get
  End Property

#End Region

#Region "IsActivated"

  Public Shared ReadOnly IsActivatedProperty As DependencyProperty = _
   DependencyProperty.Register("IsActivated", GetType(Boolean), GetType(ResourceController), New FrameworkPropertyMetadata(False))

  ' Sets or gets whether the controller is activated.
  Public Property IsActivated() As Boolean
    Get
      Return CBool(GetValue(IsActivatedProperty))
    End Get
    Set(ByVal value As Boolean)
      SetValue(IsActivatedProperty, value)
    End Set
  End Property

#End Region

#Region "ActiveDocumentService"

  ''' <summary>
  ''' A WithEvents field: assigning it subscribes ActiveDocumentChangedHandler, and setting it to
  ''' Nothing in Terminate unsubscribes it.
  ''' </summary>
  Private WithEvents _activeDocumentService As Interfaces.IActiveDocumentService

  Protected ReadOnly Property ActiveDocumentService() As Interfaces.IActiveDocumentService
    Get
      Return _activeDocumentService
    End Get
  End Property
#End Region

#Region "ActiveConfigurationService"
#End Region

#Region "SelectedItemProxy"

  Private _selectedItemProxy As Interfaces.ISelectedItemProxy

  Protected ReadOnly Property SelectedItemProxy() As Interfaces.ISelectedItemProxy
    Get
      Return _selectedItemProxy
    End Get
  End Property

#End Region

#Region "SelectionProvider"

  ''' <summary>
  ''' Assigning this field hooks SelectionsChangedHandler. The field is set only if the container
  ''' holds a "SelectionProvider".
  ''' </summary>
  Private WithEvents _selectionProvider As Interfaces.ISelectionProvider

  Public ReadOnly Property SelectionProvider() As Interfaces.ISelectionProvider
    Get
      Return _selectionProvider
    End Get
  End Property

#End Region

#Region "Documents"

  ''' <summary>
  ''' Assigning this field hooks InvokeParameterValueChangeScript to DocumentParameterValueChanged.
  ''' </summary>
  Private WithEvents _documents As Cad.DocumentCollection

  Protected ReadOnly Property Documents() As Cad.DocumentCollection
    Get
      Return _documents
    End Get
  End Property



#End Region

#Region "Selections"

  ''' <summary>
  ''' Replacing this field through the provider moves the CollectionChanged subscription to the new
  ''' collection, because the field is declared WithEvents.
  ''' </summary>
  Private WithEvents _selections As Interfaces.SelectionInfoCollection

  ' Gets the controller's selections, as taken from the selection provider.
  Public ReadOnly Property Selections As Interfaces.SelectionInfoCollection
    Get
      Return _selections
    End Get
  End Property

#End Region

#Region "IsInitialized"

  Private _isInitialized As Boolean

  Protected Property IsInitialized() As Boolean
    Get
      Return _isInitialized
    End Get
    Set(ByVal value As Boolean)
      _isInitialized = value
    End Set
  End Property

#End Region

#End Region

#Region "Miscellaneous"

#Region "Initialize Method"

  ''' <summary>
  ''' Order matters here. The script host is compiled before InitializeParameterScriptActions,
  ''' because CreateScriptInvoker copies the host's Implementation at the moment each invoker is
  ''' created. A missing "ScriptHost" resource makes TryCast return Nothing, and the IsCompiled call
  ''' then fails.
  ''' </summary>
  Protected Overridable Sub Initialize()
    System.Diagnostics.Trace.WriteLine(String.Format("Initializing {0}", Me.GetType().Name))
    InitializeCommands()
    Dim host As ScriptHost = TryCast(ResourceContainer.Resources("ScriptHost"), ScriptHost)
    If Not host.IsCompiled() Then
      host.Compile()
    End If
    Dim errors As ResourceErrorCollection
    ' Compile errors do not stop initialization. They are added to the shared "Errors" collection
    ' so the user can see them.
    If host.CompileErrors IsNot Nothing AndAlso host.CompileErrors.Count > 0 Then
      errors = ResourceContainer.Resources("Errors")
      For Each [error] As CompileError In host.CompileErrors
        errors.Add(New ResourceError("Compile error in script: " & [error].Description))
      Next
    End If
    ' Ensure that the application-global resource lists are properly set up.
    _documents = ResourceContainer.Resources("Documents")
    _selectedItemProxy = TryCast(ResourceContainer.Resources("SelectedItemProxy"), Interfaces.ISelectedItemProxy)
    ' If we have an active document service, subscribe to it.
    If ResourceContainer.Resources.Contains("ActiveDocumentService") Then
      _activeDocumentService = ResourceContainer.Resources("ActiveDocumentService")
    End If
    If ResourceContainer.Resources.Contains("Documents") Then
      _documents = ResourceContainer.Resources("Documents")
      ' If there is an active document then ensure that it is loaded.
      If _activeDocumentService IsNot Nothing AndAlso Not String.IsNullOrEmpty(_activeDocumentService.ActiveDocumentName) Then
        EnsureDocumentExists(_activeDocumentService.ActiveDocumentName)
      End If
    End If
    If ResourceContainer.Resources.Contains("SaveAsListener") Then
      Dim saveAs As Interfaces.ISaveAsWindowListener = ResourceContainer.Resources("SaveAsListener")
      ' Lets the host's save-as window ask this controller for a proposed file name.
      saveAs.GetProposedFileNameDelegate = New Interfaces.ISaveAsWindowListener.GetProposedFileNameForDelegate(AddressOf GetProposedFileName)
    End If
    If ResourceContainer.Resources.Contains("SelectionProvider") Then
      _selectionProvider = ResourceContainer.Resources("SelectionProvider")
    End If
    InitializeParameterScriptActions()
    ' Set last, so an exception earlier in the method leaves the controller uninitialized and the
    ' next Activate tries again.
    _isInitialized = True
  End Sub

#End Region

#Region "IsTerminated Property"

  Private _isTerminated As Boolean = False

  Public ReadOnly Property IsTerminated() As Boolean
    Get
      Return _isTerminated
    End Get
  End Property

#End Region

#Region "Terminate Method"

  ''' <summary>
  ''' The rollback, reset and clear steps are wrapped so that a failure in them is only traced. The
  ''' references and command collections are still released and IsTerminated ends up True.
  ''' </summary>
  Public Overridable Sub Terminate()
    System.Diagnostics.Trace.WriteLine(String.Format("Terminating {0}", Me.GetType().Name))
    Try
      RollbackNumberGenerators()
      ResetChanges()
      ClearSelectedItems()
      ClearDocuments()
    Catch e As Exception
      System.Diagnostics.Trace.WriteLine(e.Message)
      System.Diagnostics.Trace.WriteLine(e.StackTrace)
    End Try
    _selections = Nothing
    _selectionProvider = Nothing
    _selectedItemProxy = Nothing
    _documents = Nothing
    _activeDocumentService = Nothing
    _commands.Dispose()
    _commands = Nothing
    _documentCommands.Dispose()
    _documentCommands = Nothing
    _modeChangeCommands.Dispose()
    _modeChangeCommands = Nothing
    _modeSpecificCommands.Dispose()
    _modeSpecificCommands = Nothing
    _macroCommands.Dispose()
    _macroCommands = Nothing
    _profileCommands.Dispose()
    _profileCommands = Nothing
    _isInitialized = False
    _commandSink = Nothing
    _parameterScriptActions = Nothing
    _resourceContainer = Nothing
    _isTerminated = True
  End Sub

#End Region

#Region "Activate Method"

  ''' <summary>
  ''' Initialization is lazy and happens at most once, until Terminate clears the flag.
  ''' </summary>
  Protected Overridable Sub Activate()
    If Not _isInitialized Then
      Initialize()
    End If
    System.Diagnostics.Trace.WriteLine(String.Format("Activating {0}", Me.GetType().Name))
  End Sub

#End Region

#Region "Disactivate Method"

  Protected Overridable Sub Disactivate()
    System.Diagnostics.Trace.WriteLine(String.Format("Disactivating {0}", Me.GetType().Name))
  End Sub

#End Region

#Region "Commands"

  ''' <summary>
  ''' Adds the profile, document and macro commands. Mode-change and mode-specific commands are left
  ''' for subclasses that override this method.
  ''' </summary>
  Protected Overridable Sub InitializeCommands()

    System.Diagnostics.Trace.WriteLine(String.Format("Initializing commands of {0}", Me.GetType().Name))

#Region "Profile Commands"

    ProfileCommands.Add(New BrowseProfileCommand(Me))
    ProfileCommands.Add(New ReloadProfileCommand(Me))
    ProfileCommands.Add(New EditProfileCommand(Me))

#End Region

#Region "Document Commands"

    DocumentCommands.Add(New OpenDocumentCommand(Me))
    DocumentCommands.Add(New SaveDocumentAsCommand(Me))
    DocumentCommands.Add(New SaveDocumentAsCopyCommand(Me))

#End Region

#Region "Macro Commands"

    MacroCommands.Add(New BrowseMacroFolderCommand(Me))
    MacroCommands.Add(New RunSelectedMacroCommand(Me))

#End Region

  End Sub

#End Region

#Region "OnPropertyChanged Method"
  ' Is called when a dependency property has changed.
  Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
    ' Reacts only to IsActivated. A change to True activates and a change to False disactivates,
    ' and other properties pass through untouched.
    MyBase.OnPropertyChanged(e)
    If e.Property Is IsActivatedProperty Then
      If e.NewValue Then
        ' New activation state: true
        Activate()
      Else
        ' New activation state: false
        Disactivate()
      End If
    End If
  End Sub

#End Region

#Region "OnSelectionsChanged Method"

  ' Is called when the user (or the host) changes the active selection.
  Private Sub SelectionsChangedHandler(ByVal sender As Object, ByVal e As EventArgs) Handles _selectionProvider.SelectionsChanged
    ' Swapping the collection re-targets SelectionsCollectionChangedHandler to the provider's new
    ' selections.
    _selections = _selectionProvider.Selections
  End Sub

  Protected Overridable Sub OnSelectionsChanging()
  End Sub

#End Region

#Region "Handling of _selections"

  ''' <summary>
  ''' Clears any earlier message first. It sets the read-only warning if at least one selected
  ''' item's document is read-only. Each item is looked up by its component file when one was
  ''' created, and otherwise by its document file.
  ''' </summary>
  Private Sub SelectionsCollectionChangedHandler(ByVal sender As Object, ByVal e As EventArgs) Handles _selections.CollectionChanged
    OnSelectionsChanging()
    ResourceContainer.Message = Nothing
    Dim isReadOnly As Boolean = False
    Dim doc As Cad.Document
    For Each selectionInfo As Interfaces.ISelectionInfo In _selections
      If String.IsNullOrEmpty(selectionInfo.ComponentFileName) Then
        ' The selectionprovider did not create a corresponding component in the document.
        doc = Documents(selectionInfo.DocumentFileName)
      Else
        ' The selectionprovider did create a corresponding component in the document.
        doc = Documents(selectionInfo.ComponentFileName)
      End If
      If (doc.IsReadOnly) Then
        isReadOnly = True
      End If
    Next
    If isReadOnly Then
      ResourceContainer.Message = "One or more of the selected components are in read-only state."
    End If
  End Sub

#End Region

#Region "ActiveDocumentService"

  Private Sub ActiveDocumentChangedHandler(ByVal sender As Object, ByVal e As EventArgs) Handles _activeDocumentService.ActiveDocumentChanged
    OnActiveDocumentChanged()
  End Sub

  ''' <summary>
  ''' Everything tied to the old active document is dropped before the new one is loaded: number
  ''' generators are rolled back, changes reset, selection and document list cleared. This way the
  ''' collection holds no document from the previous one.
  ''' </summary>
  Protected Overridable Sub OnActiveDocumentChanged()
    RollbackNumberGenerators()
    ResetChanges()
    ClearSelectedItems()
    ClearDocuments()
    EnsureDocumentExists(_activeDocumentService.ActiveDocumentName)
    ResourceContainer.Message = Nothing
  End Sub

#End Region

#Region "GetProposedFileName"
  ' Gets the proposed filename for the file with the specified name.
  Protected Overridable Function GetProposedFileName(ByVal documentFileName As String) As String
    ' Stays False unless the setting parses as a Boolean such as "True". Any other text turns off
    ' automatic naming, and the method then returns Nothing.
    Dim propose As Boolean = False
    Boolean.TryParse(ResourceContainer.Profile.Settings.Sections("General").Settings("EnableAutomaticFileNamingInSaveAsDialog").Value, propose)
    If propose Then
      Dim fileName As String = documentFileName
      If ResourceContainer.Resources.Contains("Documents") Then
        Dim docCol As Cad.DocumentCollection = ResourceContainer.Resources("Documents")
        Dim doc As Cad.Document = docCol(documentFileName)
        Dim rootComponent As Cad.RootComponent = New Cad.RootComponent(doc, doc.ActiveConfiguration)
        Dim fileNameGenerator As Cad.FileNameGenerator = New Cad.FileNameGenerator(ResourceContainer.Profile.FileNameDefinitions, ResourceContainer.Profile.DirectoryNameDefinitions)
        ' Setting keys are built from the document type. For example, a Part reads
        ' "PartFileNameDefinitionId" from the "General" section.
        Dim fileNameDefinitionId As String = doc.Type.ToString() & "FileNameDefinitionId"
        Dim defId As String = ResourceContainer.Profile.Settings.Sections("General").Settings(fileNameDefinitionId).Value
        ' With no definition id, or one that the generator does not know, the document's own name
        ' is returned unchanged.
        If (Not String.IsNullOrEmpty(defId)) Then
          If fileNameGenerator.FileNameDefinitionExists(defId) Then
            fileName = fileNameGenerator.GetProposedFileNameFor(rootComponent, defId)
          End If
        End If
      End If
      Return fileName
    End If
    Return Nothing
  End Function
#End Region

#Region "GetProposedDirectoryName"
  ''' <summary>
  ''' Works like GetProposedFileName, but uses the folder-creation setting and keys such as
  ''' "AssemblyDirectoryNameDefinitionId". The result is String.Empty rather than Nothing when
  ''' nothing is proposed.
  ''' </summary>
  Protected Overridable Function GetProposedDirectoryName(ByVal documentFileName As String) As String
    Dim directoryName As String = String.Empty
    Dim propose As Boolean = False
    Boolean.TryParse(ResourceContainer.Profile.Settings.Sections("General").Settings("EnableAutomaticFolderCreationInSaveAsDialog").Value, propose)
    If propose AndAlso ResourceContainer.Resources.Contains("Documents") Then
      Dim docCol As Cad.DocumentCollection = ResourceContainer.Resources("Documents")
      Dim doc As Cad.Document = docCol(documentFileName)
      Dim rootComponent As Cad.RootComponent = New Cad.RootComponent(doc, doc.ActiveConfiguration)
      Dim fileNameGenerator As Cad.FileNameGenerator = New Cad.FileNameGenerator(ResourceContainer.Profile.FileNameDefinitions, ResourceContainer.Profile.DirectoryNameDefinitions)
      Dim directoryNameDefinitionId As String = doc.Type.ToString() & "DirectoryNameDefinitionId"
      Dim defId As String = ResourceContainer.Profile.Settings.Sections("General").Settings(directoryNameDefinitionId).Value
      If (Not String.IsNullOrEmpty(defId)) Then
        If fileNameGenerator.DirectoryNameDefinitionExists(defId) Then
          directoryName = fileNameGenerator.GetProposedDirectoryNameFor(rootComponent, defId)
        End If
      End If
    End If

    Return directoryName
  End Function
#End Region

#Region "EnsureDocumentExists"

  ' Makes sure that the document with the specified name is loaded (so that the Documents collection
  ' will contain a document with this name).
  Private Sub EnsureDocumentExists(ByVal documentName As String)
    ' Calls from other threads are marshalled to the dispatcher thread at ContextIdle priority.
    ' Invoke blocks the caller until that call has finished.
    If Me.Dispatcher.Thread IsNot System.Threading.Thread.CurrentThread Then
      Me.Dispatcher.Invoke(New Action(Of String)(AddressOf EnsureDocumentExists), DispatcherPriority.ContextIdle, documentName)
      Return
    End If

    ' The result is discarded; the lookup is made only for the loading effect described above.
    Dim doc As Cad.Document = _documents(documentName)
  End Sub

#End Region

#Region "Parameter Script Actions"

  ''' <summary>
  ''' Maps a parameter path to the invoker that computes a value when the user changes that
  ''' parameter.
  ''' </summary>
  Private _parameterScriptActions As New Dictionary(Of String, ScriptInvoker)

  ''' <summary>
  ''' For each parameter definition that has a ScriptActionRef, uses the first script action
  ''' definition whose Id matches. Unmatched references are skipped. Two definitions that share a
  ''' ParameterPath make Dictionary.Add throw.
  ''' </summary>
  Private Sub InitializeParameterScriptActions()
    Dim parameterDefinitionNamespace As XNamespace = "http://www.solbelia.com/Schemas/Cad/ParameterDefinition.1.1.0.xsd"
    Dim parameterDefinitionName As XName = parameterDefinitionNamespace + "ParameterDefinition"
    Dim scriptHostNamespace As XNamespace = "http://www.solbelia.com/Schemas/Scripting/ScriptHost.1.1.0.xsd"
    Dim scriptActionDefinitionsName As XName = scriptHostNamespace + "ScriptActionDefinitions"
    Dim scriptActionDefinitionName As XName = scriptHostNamespace + "ScriptActionDefinition"
    Dim parameterDefinitionElements As IEnumerable(Of XElement) = _
      From parameterDefinitionElement In CType(ResourceContainer.Profile.ParameterDefinitions, XElement).Descendants(parameterDefinitionName) _
      Where Not String.IsNullOrEmpty(parameterDefinitionElement.@ScriptActionRef) _
      Select parameterDefinitionElement

    For Each parameterDefinitionElement As XElement In parameterDefinitionElements

      ' The XElelment namely parameterDefinitionElement is a ParameterDefinition element.
      ' Its ScriptActionRef attribute references the Id attribute value of a ScriptActionDefinition element.
      ' That particular ScriptActionDefinition element is executed to assign a value
      ' to the parameter. The value of the parameter's ParameterPath attribute is stored in parameterPath.
      Dim scriptActionId As String = parameterDefinitionElement.@ScriptActionRef
      Dim referercedScriptActionDefinitionElements As IEnumerable(Of XElement) = _
        From scriptActionDefinitionElement As XElement In CType(ResourceContainer.Profile.Script, XElement).Elements(scriptActionDefinitionsName).Elements(scriptActionDefinitionName) _
        Where scriptActionDefinitionElement.@Id = scriptActionId _
        Select scriptActionDefinitionElement

      If referercedScriptActionDefinitionElements.Count() > 0 Then
        Dim scriptActionDefinitionElement As XElement = referercedScriptActionDefinitionElements.First()
        Dim parameterPath As String = parameterDefinitionElement.@ParameterPath
        Dim invoker As ScriptInvoker = CreateScriptInvoker(scriptActionDefinitionElement)
        _parameterScriptActions.Add(parameterPath, invoker)
      End If

    Next

  End Sub

  ' Creates a ScriptInvoker from the specified script action definition element
  Public Function CreateScriptInvoker(ByVal scriptActionDefinitionElement As XElement) As ScriptInvoker
    ' The invoker takes the script host's Implementation as it is now, so it must be created after
    ' compilation.
    Dim invoker As ScriptInvoker = New ScriptInvoker
    Dim parameterDefinitionNamespace As XNamespace = "http://www.solbelia.com/Schemas/Cad/ParameterDefinition.1.1.0.xsd"
    Dim parameterDefinitionName As XName = parameterDefinitionNamespace + "ParameterDefinition"
    invoker.SelectedItemProxy = ResourceContainer.Resources("SelectedItemProxy")
    invoker.Implementation = CType(ResourceContainer.Resources("ScriptHost"), ScriptHost).Implementation
    invoker.MethodName = scriptActionDefinitionElement.@ScriptMethodName
    ' Enum.Parse throws when ScriptInvocationMode is missing or is not a ScriptInvocationMode
    ' name, so each script action needs a valid mode.
    invoker.Mode = System.[Enum].Parse(GetType(ScriptInvocationMode), scriptActionDefinitionElement.@ScriptInvocationMode)
    If Not String.IsNullOrEmpty(scriptActionDefinitionElement.@ScriptParameter) Then
      invoker.Parameter = scriptActionDefinitionElement.@ScriptParameter
    End If

    ' ScriptInvoker.ParameterPath receives the ParameterPath attribute value
    ' of the parameter definition referenced by ScriptTargetParameterRef.

    If Not String.IsNullOrEmpty(scriptActionDefinitionElement.@ScriptTargetParameterRef) Then
      ' The target is searched across the whole XML document that owns the script action element.
      ' Only the first definition with a matching Id is used.
      Dim referencedParameterDefinitionElements As IEnumerable(Of XElement) = _
        From parameterDefinitionElement As XElement In scriptActionDefinitionElement.Document.Root.Descendants(parameterDefinitionName) _
        Where parameterDefinitionElement.@Id = scriptActionDefinitionElement.@ScriptTargetParameterRef _
        Select parameterDefinitionElement

      If referencedParameterDefinitionElements.Count > 0 Then
        Dim referencedParameterDefinitionElement = referencedParameterDefinitionElements.First()
        invoker.ParameterPath = referencedParameterDefinitionElement.@ParameterPath
      End If

    End If

    Return invoker
  End Function

#End Region

#Region "Documents"

  ''' <summary>
  ''' A document counts when its "Material@ObveVikMaterialData" parameter holds a local value,
  ''' meaning one set in this session rather than one read from the file.
  ''' </summary>
  Protected Function GetDocumentsThatHaveMaterialChanges() As Cad.Document()
    Dim result As List(Of Cad.Document) = New List(Of Cad.Document)
    For Each doc As Cad.Document In Documents
      If CType(doc.Parameter("Material@ObveVikMaterialData"), Cad.Parameter).State = Interfaces.Cad.ParameterValueState.LocalValue Then
        result.Add(doc)
      End If
    Next
    Return result.ToArray()
  End Function

  Protected Function GetDocumentsHaveMaterialChanges() As Boolean
    Return Documents.HasMaterialChanges()
  End Function

  ''' <summary>
  ''' Finds the loaded document whose file name, without its folder, matches the active one ignoring
  ''' case; the last match wins. If none matches, it falls back to the collection indexer with the
  ''' full name. Both assemblies and parts are rebuilt; drawings are not.
  ''' </summary>
  Protected Sub RebuildIfMaterialChangesOnAssemblyDocument()
    Dim activeDocServ As Interfaces.IActiveDocumentService = ResourceContainer.Resources("ActiveDocumentService")
    Dim activeDocName As String = activeDocServ.ActiveDocumentName
    If String.IsNullOrEmpty(activeDocName) Then
      Exit Sub
    End If
    Dim activeDoc As Cad.Document = Nothing
    For Each aDoc As Cad.Document In Documents
      If IO.Path.GetFileName(aDoc.FullPath).ToUpper().Equals(IO.Path.GetFileName(activeDocName).ToUpper()) Then
        activeDoc = aDoc
      End If
    Next
    If activeDoc Is Nothing Then
      activeDoc = Documents(activeDocName)
    End If
    If activeDoc IsNot Nothing Then
      If activeDoc.Type = Interfaces.DocumentType.Assembly Or activeDoc.Type = Interfaces.DocumentType.Part Then
        activeDoc.EditRebuild()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Commits the uncommited references to the number generators
  ''' </summary>
  Protected Sub CommitNumberGenerators()
    ' Does nothing when the container has no "NumberGenerators".
    If Not ResourceContainer.Resources.Contains("NumberGenerators") Then
      Exit Sub
    End If
    Dim numberGenerators As NumberGenerator.NumberGeneratorDictionary = ResourceContainer.Resources("NumberGenerators")
    numberGenerators.Commit()
  End Sub

  ''' <summary>
  ''' Rolls back the uncommited references to the number generators
  ''' </summary>
  Protected Sub RollbackNumberGenerators()
    If Not ResourceContainer.Resources.Contains("NumberGenerators") Then
      Exit Sub
    End If
    Dim numberGenerators As NumberGenerator.NumberGeneratorDictionary = ResourceContainer.Resources("NumberGenerators")
    numberGenerators.Rollback()
  End Sub

  ''' <summary>
  ''' Sets the special attributes on the documents collection.
  ''' </summary>
  ''' <param name="specialAttributeDefinitions">The special attribute definitions</param>
  Public Sub SetSpecialAttributes(specialAttributeDefinitions As Dictionary(Of String, String))
    ' The map comes from GetSpecialAttributeMap; writing it is left to the document collection.
    If Not ResourceContainer.Resources.Contains("Documents") Then
      Exit Sub
    End If
    Dim docs As Cad.DocumentCollection = TryCast(ResourceContainer.Resources("Documents"), Cad.DocumentCollection)
    docs.SetSpecialAttributes(specialAttributeDefinitions)
  End Sub

  ''' <summary>
  ''' Commits all pending document changes. ApplyCommand and CancelCommand call it after their own
  ''' steps.
  ''' </summary>
  Protected Sub CommitChanges()
    If Not ResourceContainer.Resources.Contains("Documents") Then
      Exit Sub
    End If
    Dim docs As Cad.DocumentCollection = TryCast(ResourceContainer.Resources("Documents"), Cad.DocumentCollection)
    docs.CommitChanges()
  End Sub

  ''' <summary>
  ''' Discards pending changes. Every rollback path calls it right after RollbackNumberGenerators.
  ''' </summary>
  Protected Sub ResetChanges()
    If Not ResourceContainer.Resources.Contains("Documents") Then
      Exit Sub
    End If
    Dim docs As Cad.DocumentCollection = TryCast(ResourceContainer.Resources("Documents"), Cad.DocumentCollection)
    docs.ResetChanges()
  End Sub

  ''' <summary>
  ''' Copies settings from the profile's data sources into the shared DataSources dictionary. Each
  ''' AutoFill DataFileRef gets the FileName of the TextFile with the same Id. Each
  ''' QueryParameterRef gets the Value of the Parameter with the same Id. An unmatched reference is
  ''' set to an empty string.
  ''' </summary>
  Protected Sub SetDefaultMenuFileNamesAndQueryParameterValues()
    If ResourceContainer Is Nothing Then Exit Sub
    If ResourceContainer.Profile Is Nothing Or Not ResourceContainer.Resources.Contains("DataSources") Then
      Exit Sub
    End If
    Dim activeProfile As Profile = ResourceContainer.Profile
    Dim dataSourceDictionary As Data.DataSource.DataSourceDictionary = ResourceContainer.Resources("DataSources")
    For Each fileName As String In From parameterDefinitionElement In CType(activeProfile.ParameterDefinitions, XElement).Descendants("{http://www.solbelia.com/Schemas/Cad/ParameterDefinition.1.1.0.xsd}AutoFill")
                                   Let dataFileRefAttribute = parameterDefinitionElement.@DataFileRef
                                   Where Not String.IsNullOrEmpty(dataFileRefAttribute)
                                   Select dataFileRefAttribute
      Dim dataFileFileName As String = String.Empty
      Dim dataFile = From dataFileElement In CType(activeProfile.DataSources, XElement).Descendants("{http://www.solbelia.com/Schemas/Data.1.1.0.xsd}TextFile")
                     Where dataFileElement.@Id = fileName
      If dataFile.Count > 0 Then
        dataFileFileName = dataFile(0).@FileName
      End If
      dataSourceDictionary.SetDataFileFileName(fileName, dataFileFileName)
    Next
    For Each queryParameterName As String In From parameterDefinitionElement In CType(activeProfile.ParameterDefinitions, XElement).Descendants("{http://www.solbelia.com/Schemas/Cad/ParameterDefinition.1.1.0.xsd}AutoFill")
                                             Let queryParameterRefAttribute = parameterDefinitionElement.@QueryParameterRef
                                             Where Not String.IsNullOrEmpty(queryParameterRefAttribute)
                                             Select queryParameterRefAttribute
      Dim queryParameterValue As String = String.Empty
      Dim queryParameter = From queryParameterElement In CType(activeProfile.DataSources, XElement).Descendants("{http://www.solbelia.com/Schemas/Data.1.1.0.xsd}Parameter")
                           Where queryParameterElement.@Id = queryParameterName
      If queryParameter.Count > 0 Then
        queryParameterValue = queryParameter(0).@Value
      End If
      dataSourceDictionary.SetQueryParameterValue(queryParameterName, queryParameterValue)
    Next
  End Sub

#Region "Clear Documents"
  Protected Overridable Sub ClearDocuments()
    Dim docs As Cad.DocumentCollection = TryCast(ResourceContainer.Resources("Documents"), Cad.DocumentCollection)
    If docs Is Nothing Then
      Exit Sub
    End If
    Dim docsToRemove As New List(Of Cad.Document)
    ' Copies the items before removing them, so the collection is not changed while it is being
    ' enumerated.
    docsToRemove.AddRange(docs)
    For Each doc As Cad.Document In docsToRemove.ToArray()
      docs.Remove(doc)
    Next
  End Sub
#End Region

#End Region

#Region "Selection"

  ''' <summary>
  ''' Uses the same copy-then-remove pattern as ClearDocuments. Does nothing when the container has
  ''' no selection provider or the provider has no selections.
  ''' </summary>
  Protected Sub ClearSelectedItems()
    If Not ResourceContainer.Resources.Contains("SelectionProvider") Then
      Exit Sub
    End If
    Dim provider As Interfaces.ISelectionProvider = TryCast(ResourceContainer.Resources("SelectionProvider"), Interfaces.ISelectionProvider)
    If provider.Selections IsNot Nothing Then
      Dim infoToRemove As New List(Of Interfaces.ISelectionInfo)
      infoToRemove.AddRange(provider.Selections)
      For Each info As Interfaces.ISelectionInfo In infoToRemove.ToArray()
        provider.Selections.Remove(info)
      Next
    End If
  End Sub

#End Region

#Region "SaveAs command"
  ''' <summary>
  ''' TypeOf matches only SaveDocumentAsCommand. SaveDocumentAsCopyCommand is a sibling class, not a
  ''' subclass, so the copy variant is never picked here.
  ''' </summary>
  Public Sub OpenSaveAsDialog()
    Dim saveAsCommands = From cmd In DocumentCommands
                         Where TypeOf (cmd) Is SaveDocumentAsCommand
                         Select cmd
    If saveAsCommands.Count > 0 Then
      CType(saveAsCommands(0), SaveDocumentAsCommand).Execute()
    End If
  End Sub
#End Region

#End Region

#Region "Parameter Value Changed"
  Private _commandSink As New CommandSink
  Public ReadOnly Property CommandSink() As ICommandSink Implements ICommandTarget.CommandSink
    Get
      Return _commandSink
    End Get
  End Property

  ''' <summary>
  ''' Runs only for values the user changed locally. It looks up the script action for the
  ''' parameter's path and writes the script's result to the target parameter in the same
  ''' configuration.
  ''' </summary>
  Private Sub InvokeParameterValueChangeScript(ByVal sender As Object, ByVal e As Interfaces.Cad.ParameterValueChangedEventArgs) Handles _documents.DocumentParameterValueChanged
    Dim doc As Cad.Document = CType(e.Parameter.Info.Feature.Document, Cad.Document)
    Dim configuration As Cad.Configuration = CType(e.Parameter.Configuration, Cad.Configuration)
    Dim parameter As Cad.Parameter = doc.ParameterValues(CType(e.Parameter.Info, Cad.ParameterInfo), configuration)
    If parameter.State = Interfaces.Cad.ParameterValueState.LocalValue Then
      ' The value of the parameter has been changed by the user
      Dim parameterPath As String = e.Parameter.Info.Path
      ' Paths are cut to their first two parts. For example, "Length@Sketch1@Extra" becomes
      ' "Length@Sketch1", which matches the keys stored by InitializeParameterScriptActions.
      Dim pathTokens As String() = parameterPath.Split(New Char() {"@"c})
      If pathTokens.Count > 2 Then
          parameterPath = pathTokens(0) & "@" & pathTokens(1)
      End If
      If _parameterScriptActions.ContainsKey(parameterPath) Then
        ' There is a script that should be executed to
        ' obtain the value to assign to the parameter
        Dim api As ScriptApi = ResourceContainer.Resources("ScriptApi")
        ' The script API's current document and configuration are saved here and restored in
        ' Finally, so the script sees the changed document while it runs and the previous context
        ' returns even if it throws.
        Dim document As Cad.Document = api.Document.ActualDocument
        Dim referencedConfiguration As Cad.Configuration = api.Document.ReferencedConfiguration
        Try
          api.Document.ActualDocument = doc
          api.Document.ReferencedConfiguration = configuration
          Dim invoker As ScriptInvoker = _parameterScriptActions(parameterPath)
          Dim parameterValue As Interfaces.Cad.ParameterValue = invoker.InvokeScript()
          ' With no target path, the script still runs, but its result is discarded.
          If Not String.IsNullOrEmpty(invoker.ParameterPath) Then
            doc.Parameter(invoker.ParameterPath, configuration).Value = parameterValue
          End If
        Catch ex As Exception
          Throw
        Finally
          api.Document.ActualDocument = document
          api.Document.ReferencedConfiguration = referencedConfiguration
        End Try
      End If
    End If
  End Sub
#End Region


  ''' <summary>
  ''' Mode switching is handled entirely by the container, using the key it is given.
  ''' </summary>
  Public Sub ChangeModeTo(ByVal targetModeKey As String)
    ResourceContainer.SetApplicationMode(targetModeKey)
  End Sub

#Region "Macro Box"
  Protected Overridable Sub UpdateMacroList()
    ResourceContainer.UpdateMacroList()
  End Sub

#End Region

End Class
