' Copies a chosen set of CAD documents (parts, assemblies, drawings and cut-list items) to new
' paths and rewires the references between the copies. Each component's choices (proposed file
' name, directory, and whether the name was set manually) are stored as attached dependency
' properties on its data object, and their accessors move onto the owning dispatcher thread.
' Initialize prepares the run: it reads settings, opens an SwDocumentMgr application, runs
' validation and rule sub-processors, creates target folders and fills in default directories.
' Terminate orders the components, builds DocumentInfo entries into a CopyInfo, asks whether
' existing files may be overwritten, copies files, rewrites references and custom properties, then
' updates and rebuilds the root copy through the document operation service. Terminate depends on
' _copyInfo, _application and _documentOperationService, which only Initialize sets, so Initialize
' has to run first.
Imports System.Windows
Imports System.Windows.Media
Imports System.Threading
Imports SwDocumentMgr
Imports SolbeLia.Cad.Component
Imports SolbeLia.Wpf.Helpers
Imports SolbeLia.Library.Settings
Imports SolbeLia.Extensions
Imports SolbeLia.Wpf
<ComponentProcessorAttribute()> _
Public Class CopyModelStructureProcessor
    Inherits ComponentProcessor

    ''' <summary>
    ''' Passes its own type to the base constructor, which has the XElement overload as its
    ''' counterpart; both constructors set the same Description.
    ''' </summary>
    Sub New()
        MyBase.New(GetType(CopyModelStructureProcessor))
        Description = "Copy model structure"
    End Sub

    ''' <summary>
    ''' Builds the processor from a serialized XElement through the base constructor, then sets the
    ''' same Description as the parameterless form.
    ''' </summary>
    Sub New(ByVal source As XElement)
        MyBase.New(source)
        Description = "Copy model structure"
    End Sub

    ''' <summary>
    ''' Used only by CloseDestinationDoc and OpenDestinationDoc, which call it without a null check,
    ''' so it must be assigned before either runs.
    ''' </summary>
    Private _helper As ICopyModelScructureProcessorHelper
    Public Property Helper As ICopyModelScructureProcessorHelper
        Get
            Return _helper
        End Get
        Set(ByVal value As ICopyModelScructureProcessorHelper)
            _helper = value
        End Set
    End Property

    ''' <summary>
    ''' Optional. When it is Nothing, GetMessageProcessorResponse returns Nothing and Terminate
    ''' keeps its default of overwriting existing target files.
    ''' </summary>
    Private _messageProcessor As ICopyModelScructureProcessorMessageProcessor
    Public Property MessageProcessor As ICopyModelScructureProcessorMessageProcessor
        Get
            Return _messageProcessor
        End Get
        Set(ByVal value As ICopyModelScructureProcessorMessageProcessor)
            _messageProcessor = value
        End Set
    End Property

    ''' <summary>
    ''' Attached Boolean that defaults to False. Its change callback re-runs coercion of
    ''' ProposedNewFileName on the same object, so toggling the flag re-evaluates the stored file
    ''' name.
    ''' </summary>
    Public Shared ReadOnly FileNameWasSetManuallyProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached("FileNameWasSetManually", _
                                            GetType(Boolean), GetType(CopyModelStructureProcessor), _
                                            New System.Windows.FrameworkPropertyMetadata(False, New PropertyChangedCallback(AddressOf FileNameWasSetManuallyChangedCallback)))

    ''' <summary>
    ''' DependencyObject values may only be read on their dispatcher's thread. A call from any other
    ''' thread re-enters this same function through a synchronous Dispatcher.Invoke and returns that
    ''' result. A Nothing element throws before any dispatcher access.
    ''' </summary>
    Public Shared Function GetFileNameWasSetManually(ByVal element As DependencyObject) As Boolean
        If element Is Nothing Then Throw New ArgumentNullException("element")
        If element.Dispatcher.Thread IsNot Thread.CurrentThread Then Return element.Dispatcher.Invoke(New Func(Of DependencyObject, Boolean)(AddressOf GetFileNameWasSetManually), element)
        Return element.GetValue(FileNameWasSetManuallyProperty)
    End Function

    ''' <summary>
    ''' Uses the same thread check as the getter. The ": Return" after the marshalled Invoke stops
    ''' SetValue from also running on the calling thread.
    ''' </summary>
    Public Shared Sub SetFileNameWasSetManually(ByVal element As DependencyObject, ByVal value As Boolean)
        If element Is Nothing Then Throw New ArgumentNullException("element")
        If element.Dispatcher.Thread IsNot Thread.CurrentThread Then element.Dispatcher.Invoke(New Action(Of DependencyObject, Boolean)(AddressOf SetFileNameWasSetManually), element, value) : Return
        element.SetValue(FileNameWasSetManuallyProperty, value)
    End Sub

    ''' <summary>
    ''' Fires whenever the manual-name flag changes value, including from False to True, and forces
    ''' CoerceProposedFileNameCallback to run again against the current base value.
    ''' </summary>
    Private Shared Sub FileNameWasSetManuallyChangedCallback(ByVal d As DependencyObject, _
                                                          ByVal e As DependencyPropertyChangedEventArgs)
        d.CoerceValue(ProposedNewFileNameProperty)
    End Sub

    ''' <summary>
    ''' Attached string with no default value given, so it reads as Nothing until set. Every set
    ''' passes through CoerceProposedFileNameCallback before it is stored.
    ''' </summary>
    Public Shared ReadOnly ProposedNewFileNameProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached("ProposedNewFileName", _
                                            GetType(String), GetType(CopyModelStructureProcessor), _
                                            New System.Windows.FrameworkPropertyMetadata(New PropertyChangedCallback(AddressOf ProposedFileNameChangedCallback), New CoerceValueCallback(AddressOf CoerceProposedFileNameCallback)))

    ''' <summary>
    ''' Follows the same dispatcher-marshalling pattern as GetFileNameWasSetManually. The value
    ''' returned is the coerced one, so it may already carry the referenced document's extension.
    ''' </summary>
    Public Shared Function GetProposedNewFileName(ByVal element As DependencyObject) As String
        If element Is Nothing Then Throw New ArgumentNullException("element")
        If element.Dispatcher.Thread IsNot Thread.CurrentThread Then Return element.Dispatcher.Invoke(New Func(Of DependencyObject, String)(AddressOf GetProposedNewFileName), element)
        Return element.GetValue(ProposedNewFileNameProperty)
    End Function

    Public Shared Sub SetProposedNewFileName(ByVal element As DependencyObject, ByVal value As String)
        If element Is Nothing Then Throw New ArgumentNullException("element")
        If element.Dispatcher.Thread IsNot Thread.CurrentThread Then element.Dispatcher.Invoke(New Action(Of DependencyObject, String)(AddressOf SetProposedNewFileName), element, value) : Return
        element.SetValue(ProposedNewFileNameProperty, value)
    End Sub

    Private Shared Sub ProposedFileNameChangedCallback(ByVal d As DependencyObject, _
                                                       ByVal e As DependencyPropertyChangedEventArgs)

    End Sub

    ''' <summary>
    ''' Coerces only when the target is a ComponentData and the value is a non-empty string without
    ''' invalid file-name characters; every other case stores the value unchanged. When the name has
    ''' no extension, the one from the component's referenced document is appended. Example:
    ''' "Bracket" with a referenced file "Part1.SLDPRT" is stored as "Bracket.SLDPRT". "Bracket.v2"
    ''' already has the extension ".v2" and is kept as is.
    ''' </summary>
    Private Shared Function CoerceProposedFileNameCallback(ByVal d As DependencyObject, _
                                                           ByVal baseValue As Object) As Object
        Dim cd As Component.ComponentData = TryCast(d, Component.ComponentData)
        If cd IsNot Nothing Then
            Try
                Dim value As String = TryCast(baseValue, String)
                If String.IsNullOrEmpty(value) And Not GetFileNameWasSetManually(d) Then
                End If

                Dim invalidChars() As Char = System.IO.Path.GetInvalidFileNameChars()

                ' An empty name or one containing a character from GetInvalidFileNameChars (for
                ' example '\' or '|') is returned unchanged rather than rejected.
                If String.IsNullOrEmpty(value) OrElse value.IndexOfAny(invalidChars) >= 0 Then
                    Return baseValue
                End If
                ' The extension comes from ReferencedDocument.FileName, so a ComponentData whose
                ' Component or ReferencedDocument is Nothing makes this line throw. The
                ' surrounding Catch rethrows that exception unchanged.
                Dim ext As String = System.IO.Path.GetExtension(cd.Component.ReferencedDocument.FileName)
                If String.IsNullOrEmpty(System.IO.Path.GetExtension(value)) Then
                    Return value & ext
                End If
            Catch ex As Exception
                Throw
            End Try
        End If
        Return baseValue
    End Function

    ''' <summary>
    ''' Attached string holding the target directory of a component's copy. It reads as Nothing
    ''' until set, and every set passes through CoerceProposedNewDirectoryNameCallback.
    ''' </summary>
    Public Shared ReadOnly ProposedNewDirectoryNameProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached("ProposedNewDirectoryName", _
                                            GetType(String), GetType(CopyModelStructureProcessor), _
                                            New System.Windows.FrameworkPropertyMetadata(New PropertyChangedCallback(AddressOf ProposedNewDirectoryNameChangedCallback), New CoerceValueCallback(AddressOf CoerceProposedNewDirectoryNameCallback)))

    ''' <summary>
    ''' Same dispatcher-marshalling pattern as the other attached-property getters.
    ''' EnsureTargetFoldersExist, Initialize and the DocumentInfo builders read it to form
    ''' destination paths.
    ''' </summary>
    Public Shared Function GetProposedNewDirectoryName(ByVal element As DependencyObject) As String
        If element Is Nothing Then Throw New ArgumentNullException("element")
        If element.Dispatcher.Thread IsNot Thread.CurrentThread Then Return element.Dispatcher.Invoke(New Func(Of DependencyObject, String)(AddressOf GetProposedNewDirectoryName), element)
        Return element.GetValue(ProposedNewDirectoryNameProperty)
    End Function

    Public Shared Sub SetProposedNewDirectoryName(ByVal element As DependencyObject, ByVal value As String)
        If element Is Nothing Then Throw New ArgumentNullException("element")
        If element.Dispatcher.Thread IsNot Thread.CurrentThread Then element.Dispatcher.Invoke(New Action(Of DependencyObject, String)(AddressOf SetProposedNewDirectoryName), element, value) : Return
        element.SetValue(ProposedNewDirectoryNameProperty, value)
    End Sub

    Private Shared Sub ProposedNewDirectoryNameChangedCallback(ByVal d As DependencyObject, _
                                                               ByVal e As DependencyPropertyChangedEventArgs)
    End Sub

    Private Shared Function CoerceProposedNewDirectoryNameCallback(ByVal d As DependencyObject, _
                                                                   ByVal baseValue As Object) As Object

        Try
            Dim value As String = TryCast(baseValue, String)
            Dim invalidFileChars() As Char = System.IO.Path.GetInvalidFileNameChars()
            Dim invalidPathChars() As Char = System.IO.Path.GetInvalidPathChars()

            If String.IsNullOrEmpty(value) OrElse value.IndexOfAny(invalidFileChars) > 0 OrElse value.IndexOfAny(invalidPathChars) > 0 Then
                GoTo InvalidValue
            End If

            ''Add trailing backslash if not present
            If Not value.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
                value &= System.IO.Path.DirectorySeparatorChar
            End If

InvalidValue:

        Catch ex As Exception
            Throw
        End Try

        Return baseValue
    End Function

    ''' <summary>
    ''' Fallback directory. Initialize assigns it to checked components that have no directory, it
    ''' is handed to ApplyTargetDirectoryProcessor, and RestoreComponentTargetPaths compares against
    ''' it.
    ''' </summary>
    Private _targetFolderPath As String = String.Empty
    Public Property TargetFolderPath As String
        Get
            Return _targetFolderPath
        End Get
        Set(ByVal value As String)
            _targetFolderPath = value
        End Set
    End Property

    ''' <summary>
    ''' Gathers the directory of every checked component, removes duplicates with a case-sensitive
    ''' List.Contains, and creates each directory that is missing. CreateDirectory also builds any
    ''' missing parent folders. An empty or Nothing name makes CreateDirectory throw, which surfaces
    ''' as a CopyModelStructureProcessorException naming the folder.
    ''' </summary>
    Private Sub EnsureTargetFoldersExist()
        Dim proposedDirectoryNames As New List(Of String)
        For Each comp As Component In FlattenedComponents
            If GetIsChecked(comp.Data) Then
                Dim proposedDirName As String = GetProposedNewDirectoryName(comp.Data)
                If Not proposedDirectoryNames.Contains(proposedDirName) Then proposedDirectoryNames.Add(proposedDirName)
            End If
        Next
        For Each proposedDirectoryName As String In proposedDirectoryNames
            If Not System.IO.Directory.Exists(proposedDirectoryName) Then
                Try
                    System.IO.Directory.CreateDirectory(proposedDirectoryName)
                Catch ex As Exception
                    Throw New CopyModelStructureProcessorException(String.Format("Could not create target folder: {0}", proposedDirectoryName), ex)
                End Try

            End If
        Next
    End Sub


    ''' <summary>
    ''' Runs two sub-processors in order over the same component list. ApplyTargetDirectoryProcessor
    ''' first applies TargetFolderPath, then ValidateFilePathsProcessor checks the resulting paths.
    ''' Either one ending with any result other than Succesful aborts Initialize. The validator's
    ''' collected exceptions are attached as RelatedExceptions so callers can show every failing
    ''' path.
    ''' </summary>
    Private Sub RunValidations()
        Dim validateProcessor As New ApplyTargetDirectoryProcessor()
        validateProcessor.FlattenedComponents = FlattenedComponents
        validateProcessor.TargetFolderPath = TargetFolderPath
        validateProcessor.Start(ResourceContainer, RootComponent)
        Select Case GetResult(validateProcessor)
            Case ComponentProcessorResult.Succesful
            Case Else
                Throw New CopyModelStructureProcessorException("Could not set document target paths.")
        End Select
        Dim validateFilePathsProcessor As New ValidateFilePathsProcessor()
        validateFilePathsProcessor.FlattenedComponents = FlattenedComponents
        validateFilePathsProcessor.Start(ResourceContainer, RootComponent)
        Select Case GetResult(validateFilePathsProcessor)
            Case ComponentProcessorResult.Succesful
            Case Else
                Dim ex As New CopyModelStructureProcessorException("Component validation did not pass.")
                ex.RelatedExceptions = validateFilePathsProcessor.Exceptions
                Throw ex
        End Select
    End Sub

#Region "component rules"
    ''' <summary>
    ''' Defaults to True. When False, Initialize skips RunComponentRules entirely.
    ''' </summary>
    Private _applyComponentRules As Boolean = True
    Public Property ApplyComponentRules As Boolean
        Get
            Return _applyComponentRules
        End Get
        Set(ByVal value As Boolean)
            _applyComponentRules = value
        End Set
    End Property

    '' only used to retreive exceptions
    Private _componentRulesProcessor As New ApplyComponentRulesProcessor()
    ''' <summary>
    ''' Returns the same instance on every run, so after Initialize it holds the exceptions and
    ''' result of the latest rule pass.
    ''' </summary>
    Public ReadOnly Property ComponentRulesProcessor As ApplyComponentRulesProcessor
        Get
            Return _componentRulesProcessor
        End Get
    End Property

    ''' <summary>
    ''' Only a Failed result aborts the run. Any other result lets Initialize continue, which is
    ''' looser than RunValidations, where anything but Succesful throws.
    ''' </summary>
    Private Sub RunComponentRules()
        _componentRulesProcessor.FlattenedComponents = FlattenedComponents
        _componentRulesProcessor.Start(ResourceContainer, RootComponent)
        Select Case GetResult(_componentRulesProcessor)
            Case ComponentProcessorResult.Failed
                Throw New CopyModelStructureProcessorException("Could not apply component rules.")
        End Select
    End Sub
#End Region

    Private Sub CheckOfflinePaths()
    End Sub

    ''' <summary>
    ''' Reads a fixed registry key through SettingResource. A missing section, a missing setting or
    ''' a non-boolean value is swallowed and leaves debug output off. SaveXml is overwritten on
    ''' every Initialize, so a value a caller set beforehand is replaced.
    ''' </summary>
    Private Sub ReadRegistrySettings()
        Dim settingResource As New SolbeLia.Library.Settings.SettingResource()
        settingResource.RegistryKeyName = "Software\GarneRia Software\ObveVik 5"
        settingResource.ReadFromRegistry()
        Dim outputCopyModeDebugInfo As Boolean = False
        Try
            outputCopyModeDebugInfo = Convert.ToBoolean(settingResource.Sections("General").Settings("OutputCopyModeDebugInfo").Value)
        Catch ex As Exception
        End Try
        SaveXml = outputCopyModeDebugInfo
    End Sub

    Private _referenceIdCounter As Integer = 0
    ''' <summary>
    ''' Per-run container of DocumentInfo entries and ReferenceInfo mappings. Initialize replaces it
    ''' with a new instance, so nothing carries over between runs.
    ''' </summary>
    Private _copyInfo As CopyInfo
    Private _services As SolbeLia.Interfaces.ServiceContainer
    Private _documentOperationService As SolbeLia.Interfaces.IDocumentOperationService
    ''' <summary>
    ''' Marks the run Succesful up front, so a later SetResult to Failed is the only way this
    ''' processor ends up failed.
    ''' </summary>
    Protected Overrides Sub Initialize()
        _referenceIdCounter = 0
        _copyInfo = New CopyInfo()
        ReadRegistrySettings()
        SetResult(Me, ComponentProcessorResult.Succesful)

        ' Unchecks components that have no referenced document, so none of the later
        ' selection-based loops tries to copy them.
        For Each comp As Component In FlattenedComponents
            If comp.ReferencedDocument Is Nothing Then SetIsChecked(comp.Data, False)
            SetResult(Me, ComponentProcessorResult.Succesful)
        Next

        Try
            _application = Nothing

            ' The license key comes from the resource container when present and is otherwise an
            ' empty string. The resulting SwDocumentMgr application is later used by GetDoc,
            ' GetReferences and HackCallGetRef4.
            Dim fact As New SwDocumentMgr.SwDMClassFactoryClass()
            Dim _licenseKey = String.Empty
            If ResourceContainer.Resources.Contains("DocumentManagerLicenseKey") Then _licenseKey = ResourceContainer.Resources("DocumentManagerLicenseKey")
            _application = fact.GetApplication(_licenseKey)
            ' The order matters. Target paths are applied and validated first, rules may then
            ' change components, and only afterwards are folders created from the final directory
            ' names.
            RunValidations()
            If ApplyComponentRules Then RunComponentRules()
            RunXmlProcessor()
            EnsureTargetFoldersExist()
            _destinationRootDocumentPath = String.Empty
            If FlattenedComponents IsNot Nothing Then
                _hasFlattenedComponents = True
                ' Checked components that still have no directory fall back to TargetFolderPath.
                ' RestoreComponentTargetPaths can later clear exactly these values again.
                For Each comp As Component In FlattenedComponents
                    If GetIsChecked(comp.Data) Then
                        Dim proposedNewDirectoryName As String = GetProposedNewDirectoryName(comp.Data)
                        If String.IsNullOrEmpty(proposedNewDirectoryName) Then SetProposedNewDirectoryName(comp.Data, TargetFolderPath)
                    End If
                Next
            Else
                _hasFlattenedComponents = False
            End If

            ' The document collection, the service container and the IDocumentOperationService are
            ' fetched only after every validation has passed. Terminate uses the operation service
            ' for session-side saves, rebuilds and closes.
            _documents = ResourceContainer.Resources("Documents")
            _services = ResourceContainer.Resources("ServiceContainer")
            _documentOperationService = _services.GetService(GetType(SolbeLia.Interfaces.IDocumentOperationService))

        Catch ex As Exception
            SetResult(Me, ComponentProcessorResult.Failed)
            Throw ex
        End Try
    End Sub

    Protected Sub RunXmlProcessor()
    End Sub


    Private _documents As DocumentCollection = Nothing

    ''' <summary>
    ''' Records whether FlattenedComponents was present at Initialize. GetRelatedDrawings returns an
    ''' empty array when it was not.
    ''' </summary>
    Private _hasFlattenedComponents As Boolean = False

    ''' <summary>
    ''' Initialize resets it to empty. Terminate sets it to the destination path of the single root
    ''' entry before copying, and the Helper open and close methods act on it.
    ''' </summary>
    Private _destinationRootDocumentPath As String = String.Empty
    Public ReadOnly Property DestinationRootDocumentPath As String
        Get
            Return _destinationRootDocumentPath
        End Get
    End Property

    Private _flattenedComponents As ComponentCollection
    Public Property FlattenedComponents As ComponentCollection
        Get
            Return _flattenedComponents
        End Get
        Set(ByVal value As ComponentCollection)
            _flattenedComponents = value
        End Set
    End Property

    ''' <summary>
    ''' When True, WriteProperties first deletes configuration-level properties that share names
    ''' with the values being written. The flag is also passed to SetModelParameterValue2 for
    ''' documents open in the session.
    ''' </summary>
    Private _clearConfigurationSpecificProperties As Boolean
    Public Property ClearConfigurationSpecificProperties As Boolean
        Get
            Return _clearConfigurationSpecificProperties
        End Get
        Set(ByVal value As Boolean)
            _clearConfigurationSpecificProperties = value
        End Set
    End Property

    Private _copySuppressedComponents As Boolean = True
    Public Property CopySuppressedComponents As Boolean
        Get
            Return _copySuppressedComponents
        End Get
        Set(ByVal value As Boolean)
            _copySuppressedComponents = value
        End Set
    End Property

    Private _xmlFileName As String = "Copy Mode Debug Output.xml"
    Private _saveXml As Boolean = False
    Public Property SaveXml As Boolean
        Get
            Return _saveXml
        End Get
        Set(ByVal value As Boolean)
            _saveXml = value
        End Set
    End Property

    ''' <summary>
    ''' Clears any component directory that equals TargetFolderPath, compared case-insensitively,
    ''' undoing the defaulting done in Initialize. A failure on one component is ignored so the rest
    ''' are still processed.
    ''' </summary>
    Private Sub RestoreComponentTargetPaths()
        For Each com As Component In FlattenedComponents
            Try
                If String.Equals(GetProposedNewDirectoryName(com.Data), TargetFolderPath, StringComparison.InvariantCultureIgnoreCase) Then
                    SetProposedNewDirectoryName(com.Data, String.Empty)
                End If
            Catch ex As Exception
            End Try
        Next
    End Sub

    Private _overWriteExistingFiles As Boolean = True

    ''' <summary>
    ''' Delegates to Helper for the root copy's path, so both Helper and DestinationRootDocumentPath
    ''' must be set first.
    ''' </summary>
    Private Sub CloseDestinationDoc()
        Helper.CloseDocument(DestinationRootDocumentPath, False)
    End Sub

    Private Sub OpenDestinationDoc()
        Helper.OpenDocument(DestinationRootDocumentPath)
    End Sub

    ''' <summary>
    ''' When Initialize failed, nothing is copied and the base Terminate is not called.
    ''' </summary>
    Protected Overrides Sub Terminate()
        If GetResult(Me) = ComponentProcessorResult.Failed Then
        Else
            ' Builds the copy order level by level, from the deepest level up to 0. Within a
            ' level, drawings come first, then parts, cut-list items and assemblies. Example: Q at
            ' level 2, part P and sub-assembly S at level 1, and the root at 0 give the order Q,
            ' P, S, root. Type is a flag set, so a component carrying two of these flags is added
            ' twice. Components with a negative Level are never added.
            Dim orderedComponents As IOrderedEnumerable(Of Component) = FlattenedComponents.OrderByDescending(Function(c) c.Level)
            Dim maxLevel As Integer = FlattenedComponents.Select(Function(c) c.Level).Max()
            Dim sortedComponents As New List(Of Component)
            For level As Integer = maxLevel To 0 Step -1
                Dim levelComponents As IEnumerable(Of Component) = orderedComponents.Where(Function(c) c.Level = level)
                sortedComponents.AddRange(levelComponents.Where(Function(c) (c.Type And ComponentType.DrawingComponent) = ComponentType.DrawingComponent))
                sortedComponents.AddRange(levelComponents.Where(Function(c) (c.Type And ComponentType.PartComponent) = ComponentType.PartComponent))
                sortedComponents.AddRange(levelComponents.Where(Function(c) (c.Type And ComponentType.CutListItemComponent) = ComponentType.CutListItemComponent))
                sortedComponents.AddRange(levelComponents.Where(Function(c) (c.Type And ComponentType.AssemblyComponent) = ComponentType.AssemblyComponent))
            Next
            ' A cut-list item gets an entry only if its part's entry is already present in
            ' _copyInfo.Documents at that point. Otherwise CreateDocumentElement returns Nothing
            ' and the item is dropped.
            CreateDocumentElements(sortedComponents)
            ' Only top-level entries are checked, so existing drawing targets are not reported
            ' here. A cut-list entry shares its part's destination path, so that path can be
            ' listed twice.
            Dim existingFiles As List(Of String) = CheckIfTargetFilesAlreadyExist()
            Dim overwriteFiles As Boolean = True
            If existingFiles.Count > 0 Then
                ' The response's Argument is converted with CBool. With no message processor, or a
                ' Nothing response, overwriteFiles stays True.
                Dim response As CopyModelStructureProcessorMessageResponse = GetMessageProcessorResponse(CopyModelStructureProcessorEvent.OverwriteExistingFiles, existingFiles)
                If response IsNot Nothing Then overwriteFiles = CBool(response.Argument)
            End If
            If overwriteFiles Then
                Dim rootDocuments As IEnumerable(Of DocumentInfo) = From doc As DocumentInfo In _copyInfo.Documents Where doc.IsRoot
                ' Exactly one entry may be the root. Zero roots happen when the root was
                ' unchecked, or when it was dropped in CreateDocumentElements.
                If rootDocuments.Count <> 1 Then Throw New ApplicationException("Found 0 or more than 1 root components.")
                _destinationRootDocumentPath = rootDocuments.ElementAtOrDefault(0).DestinationPath
                CopyDocuments()
                Try
                    ' Closes the source root in the CAD session so its references are not held
                    ' open while the copies are edited. Any error here is ignored.
                    _documentOperationService.CloseDocument2(_copyInfo.RootDocument.SourcePath, False)
                Catch ex As Exception
                End Try
                Trace.WriteLine("Update references.")
                Trace.Indent()
                ' Stops at the first document whose references cannot be updated. The processor is
                ' marked Failed and the exception names that destination path.
                For Each docInfo As DocumentInfo In _copyInfo.Documents
                    Try
                        UpdateReferences(docInfo)
                    Catch ex As Exception
                        SetResult(Me, ComponentProcessorResult.Failed)
                        Throw New CopyModelStructureProcessorException("Exception while updating references for document: " & docInfo.DestinationPath, ex)
                    End Try
                Next
                Trace.Unindent()
                ' Opens the root copy with references resolved. Documents of the assembly can then
                ' be open in the session, and the following loop chooses between the session-side
                ' and offline handling for each one.
                _documentOperationService.OpenDocumentResolved(_copyInfo.RootDocument.DestinationPath)
                For Each docInfo As DocumentInfo In _copyInfo.Documents
                    ' Writes each effective parameter through the session and saves after every
                    ' single parameter. Copies not open in the session instead get DoOfflineMagic,
                    ' followed by re-activating the root, and errors from both calls are ignored.
                    If _documentOperationService.IsOpenDocument(docInfo.DestinationPath) Then
                        Dim realParams As IEnumerable(Of VariableInfo) = GetActualParames(docInfo)
                        For Each param As VariableInfo In realParams
                            _documentOperationService.SetModelParameterValue2(docInfo.DestinationPath, param.Name, param.Value, ClearConfigurationSpecificProperties)
                            _documentOperationService.SaveDocument2(docInfo.DestinationPath)
                        Next
                    Else
                        Try
                            _documentOperationService.DoOfflineMagic(docInfo.DestinationPath)
                        Catch ex As Exception
                        End Try
                        Try
                            _documentOperationService.ActivateDocument(_copyInfo.RootDocument.DestinationPath)
                        Catch ex As Exception
                        End Try
                    End If
                Next
                ' The root copy is rebuilt, saved and closed last, after every child document has
                ' its references and values in place.
                _documentOperationService.Rebuild2(_copyInfo.RootDocument.DestinationPath, True)
                _documentOperationService.SaveDocument2(_copyInfo.RootDocument.DestinationPath)
                _documentOperationService.CloseDocument2(_copyInfo.RootDocument.DestinationPath, False)
                MyBase.Terminate()
            Else
                MyBase.Terminate()
                SetResult(Me, ComponentProcessorResult.Failed)
            End If
        End If
    End Sub

    Private Function GetContext(ByVal c As Component) As DocumentInfoContext
        ' The CAD session is Online and the file system Offline; any other context maps to None.
        Select Case c.ReferencedDocument.Context.ContextType
            Case DocumentContextType.CadSession
                Return DocumentInfoContext.Online
            Case DocumentContextType.FileSystem
                Return DocumentInfoContext.Offline
            Case Else
                Return DocumentInfoContext.None
        End Select
    End Function

    ''' <summary>
    ''' Drawings never become the root and carry no model key. The destination is the component's
    ''' directory, a separator, and its proposed file name, for example "C:\Out" + "\" +
    ''' "Bracket.SLDDRW" giving "C:\Out\Bracket.SLDDRW".
    ''' </summary>
    Private Function CreateDrawingElement(ByVal sourceComponent As Component) As DocumentInfo
        Dim proposedNewDirectoryName As String = GetProposedNewDirectoryName(sourceComponent.Data)
        Dim destinationPath As String = proposedNewDirectoryName & System.IO.Path.DirectorySeparatorChar & GetProposedFileName(sourceComponent)
        Dim drawing As New DocumentInfo()
        drawing.Type = DocumentInfoType.Drawing
        drawing.ModelKey = String.Empty
        drawing.SourcePath = sourceComponent.ReferencedDocument.FullPath
        drawing.DestinationPath = destinationPath
        drawing.IsRoot = False
        drawing.Context = GetContext(sourceComponent)
        Return drawing
    End Function

    ''' <summary>
    ''' A component counts as the root only when it is a RootComponent instance. A cut-list item
    ''' gets no file of its own: it reuses the destination path and context of the entry whose
    ''' source path matches its referenced document. Models get their own destination from the
    ''' proposed directory and file name.
    ''' </summary>
    Private Function CreateDocumentElement(ByVal sourceComponent As Component) As DocumentInfo
        Dim isRoot As Boolean = False
        If TypeOf sourceComponent Is RootComponent Then isRoot = True
        Dim document As New DocumentInfo()
        Dim modelKey As String = String.Empty
        Dim parameters As ParameterValueCollection
        Dim sourceModelKey As String = String.Empty
        If IsCutList(sourceComponent) Then
            ' Example: ModelKey "K" and Title "Cut1" give "K@Cut1", which splits into "K" and
            ' "Cut1". The "@" added here guarantees the split yields at least two parts.
            modelKey = sourceComponent.ModelKey & "@" & sourceComponent.Title
            Dim keyParts() As String = modelKey.Split("@"c)
            sourceModelKey = keyParts(0) & "@" & keyParts(1)
            Dim sourceDocument As DocumentInfo = _
                (From d As DocumentInfo In _copyInfo.Documents Where d.SourcePath = sourceComponent.ReferencedDocument.FullPath).FirstOrDefault()
            If sourceDocument Is Nothing Then Return Nothing
            document.Type = DocumentInfoType.CutListItem
            document.ModelKey = modelKey
            document.DestinationPath = sourceDocument.DestinationPath
            document.IsRoot = isRoot
            document.Context = sourceDocument.Context
        Else
            modelKey = sourceComponent.ModelKey
            sourceModelKey = modelKey
            Dim proposedNewDirectoryName As String = GetProposedNewDirectoryName(sourceComponent.Data)
            Dim destinationPath As String = proposedNewDirectoryName & System.IO.Path.DirectorySeparatorChar & GetProposedFileName(sourceComponent)
            ' Records a mapping from the path the component originally referenced to the new
            ' destination. FindReplacementReference can then redirect references that still name
            ' the original file.
            Dim originalPath As String = sourceComponent.OriginalReferencedDocumentPath
            If Not String.IsNullOrEmpty(originalPath) Then
                Dim ref As New ReferenceInfo
                ref.Source = originalPath
                ref.Destination = destinationPath
                _copyInfo.References.Add(ref)
            End If
            Dim sourceFileName As String = System.IO.Path.GetFileName(sourceComponent.ReferencedDocument.FullPath)
            Dim destinationFileName As String = System.IO.Path.GetFileName(destinationPath)
            document.Type = DocumentInfoType.Model
            document.SourceFileName = sourceFileName
            document.SourcePath = sourceComponent.ReferencedDocument.FullPath
            document.DestinationFileName = destinationFileName
            document.DestinationPath = destinationPath
            document.IsRoot = isRoot
            document.Context = GetContext(sourceComponent)
        End If
        ' Every uncommitted parameter becomes a VariableInfo. An empty Configuration marks a
        ' model-level value, which GetActualParames prefers when one name appears more than once.
        parameters = sourceComponent.ReferencedDocument.UncommittedParameters
        For Each param As Parameter In parameters
            Dim paramName As String = param.Definition.Name
            Dim parameterPath As String = param.Definition.FullName
            Dim configurationName As String = String.Empty
            If param.Configuration IsNot Nothing Then configurationName = param.Configuration.Name
            Dim value As Object = param.Value
            Dim variable As New VariableInfo()
            variable.Configuration = configurationName
            variable.Name = paramName
            variable.Value = CStr(value)
            variable.ParameterPath = parameterPath
            document.Variables.Add(variable)
        Next
        Return document
    End Function

    ''' <summary>
    ''' The cut-list test comes first, so a component carrying the cut-list flag is never copied,
    ''' even if it also has a part, assembly or drawing flag.
    ''' </summary>
    Protected Function HasFileToBeCopied(ByVal component As Component) As Boolean
        If (component.Type And ComponentType.CutListItemComponent) = ComponentType.CutListItemComponent Then
            Return False
        Else
            If (component.Type And ComponentType.AssemblyComponent) = ComponentType.AssemblyComponent Or _
               (component.Type And ComponentType.PartComponent) = ComponentType.PartComponent Or _
               (component.Type And ComponentType.DrawingComponent) = ComponentType.DrawingComponent Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads IsCheckedProperty directly, without dispatcher marshalling, so it must run on the data
    ''' object's thread. A Nothing value converts to False.
    ''' </summary>
    Private Function IsSelectedForCopy(ByVal component As Component) As Boolean
        Return CBool(component.Data.GetValue(IsCheckedProperty))
    End Function

    Private Function IsDrawing(ByVal component As Component) As Boolean
        If (component.Type And ComponentType.DrawingComponent) = ComponentType.DrawingComponent Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function IsCutList(ByVal component As Component) As Boolean
        If (component.Type And ComponentType.CutListItemComponent) = ComponentType.CutListItemComponent Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' An unselected component is not copied. Its original path is still mapped to its current
    ''' path, so references in the copies can be pointed at the file it now refers to. A selected
    ''' drawing is never processed on its own here; it is only attached to the entry of its selected
    ''' parent model through GetRelatedDrawings.
    ''' </summary>
    Private Sub CreateDocumentElements(ByVal components As List(Of Component))
        Dim index As Integer = 0
        While index < components.Count
            Dim component As Component = components(index)
            If Not IsSelectedForCopy(component) Then
                If Not String.IsNullOrEmpty(component.OriginalReferencedDocumentPath) Then
                    Dim ref As New ReferenceInfo
                    ref.Source = component.OriginalReferencedDocumentPath
                    ref.Destination = component.ReferencedDocument.FullPath
                    _copyInfo.References.Add(ref)
                End If
            Else
                If Not IsDrawing(component) Then
                    Dim document As DocumentInfo = CreateDocumentElement(component)
                    If document IsNot Nothing Then
                        document.Level = component.Level
                        document.Component = component
                        _copyInfo.Documents.Add(document)
                        For Each drawingComponent As Component In GetRelatedDrawings(component)
                            Dim proposedNewDirectoryName As String = GetProposedNewDirectoryName(drawingComponent.Data)
                            ' Each drawing entry records the model component in Component rather
                            ' than the drawing's own component, so UpdateReferences judges
                            ' selection by the model.
                            Dim proposedName As String = TargetFolderPath & System.IO.Path.DirectorySeparatorChar & GetProposedFileName(drawingComponent)
                            Dim drawing As DocumentInfo = CreateDrawingElement(drawingComponent)
                            drawing.Level = drawingComponent.Level
                            drawing.Component = component
                            document.Drawings.Add(drawing)
                        Next
                    End If
                End If
            End If
            index += 1
        End While
    End Sub

    ''' <summary>
    ''' Returns the destination paths of top-level entries that already exist on disk. Terminate
    ''' passes them to the message processor as the overwrite question.
    ''' </summary>
    Private Function CheckIfTargetFilesAlreadyExist() As List(Of String)
        Dim existing As New List(Of String)
        For Each doc As DocumentInfo In _copyInfo.Documents
            If System.IO.File.Exists(doc.DestinationPath) Then
                existing.Add(doc.DestinationPath)
            End If
        Next
        Return existing
    End Function

    ''' <summary>
    ''' For a source that is open in the CAD session, the service's save-as-copy is tried first.
    ''' When the source is not open, or that save returns False, the file is copied on disk,
    ''' overwriting any target. The copy's read-only bit is then cleared so it can be edited later.
    ''' </summary>
    Private Sub SaveAsDocument(ByVal de As DocumentInfo)
        Dim saved As Boolean = False
        If _documentOperationService.IsOpenDocument(de.SourcePath) Then
            saved = _documentOperationService.SaveDocumentAsCopyWithOptions2(de.SourcePath, de.DestinationPath, True, True, False)
        End If
        If Not saved Then
            Try
                System.IO.File.Copy(de.SourcePath, de.DestinationPath, True)
            Catch ex As Exception
                Throw New CopyModelStructureProcessorException(String.Format("Could not save offline document '{0}' as '{1}'", de.SourcePath, de.DestinationPath))
            End Try
            Trace.WriteLine(String.Format("Copied '{0}' as '{1}", de.SourcePath, de.DestinationPath))
            RemoveReadOnly(de.DestinationPath)
        Else
            Trace.WriteLine(String.Format("Saved '{0}' as '{1}", de.Component.ReferencedDocument, de.DestinationPath))
        End If
    End Sub
    ''' <summary>
    ''' Created in Initialize from the class factory. Every SwDocumentMgr open and reference read in
    ''' this class goes through it.
    ''' </summary>
    Private _application As ISwDMApplication = Nothing
    ''' <summary>
    ''' For each model entry, the file is copied, its custom properties are written into the copy,
    ''' and then its attached drawings are copied. Cut-list entries are skipped because
    ''' HasFileToBeCopied returns False for them. The first failure marks the run Failed and stops
    ''' copying.
    ''' </summary>
    Private Sub CopyDocuments()
        Trace.WriteLine("Copy components")
        Trace.Indent()
        For Each documentInfo As DocumentInfo In _copyInfo.Documents
            Dim comp As Component = documentInfo.Component
            Trace.WriteLine("Processing: " & documentInfo.SourcePath)
            Trace.Indent()
            If HasFileToBeCopied(comp) Then
                Trace.WriteLine("Has file to be copied.")
                Try
                    SaveAsDocument(documentInfo)
                    WriteProperties(documentInfo)
                    For Each drawingInfo As DocumentInfo In documentInfo.Drawings
                        SaveAsDocument(drawingInfo)
                    Next
                Catch ex As Exception
                    SetResult(Me, ComponentProcessorResult.Failed)
                    Throw New CopyModelStructureProcessorException("Exception while copying for component: " & comp.Title, ex)
                End Try
            Else
                Trace.WriteLine("Has no file to copy.")
            End If
            Trace.Unindent()
        Next
        Trace.Unindent()
    End Sub

    ''' <summary>
    ''' Returns Nothing when no MessageProcessor is assigned. Otherwise the processor fills in the
    ''' response object passed to it, and Terminate reads its Argument.
    ''' </summary>
    Private Function GetMessageProcessorResponse(ByVal e As CopyModelStructureProcessorEvent, ByVal data As Object) As CopyModelStructureProcessorMessageResponse
        If MessageProcessor Is Nothing Then Return Nothing
        Dim [in] As New CopyModelStructureProcessorMessage
        Dim [out] As New CopyModelStructureProcessorMessageResponse
        [out].ProcessorEvent = CopyModelStructureProcessorEvent.OverwriteExistingFiles
        [in].Data = data
        [in].ProcessorEvent = CopyModelStructureProcessorEvent.OverwriteExistingFiles
        MessageProcessor.ProcessMessage([in], [out])
        Return [out]
    End Function

    ''' <summary>
    ''' Matches on file name only, case-insensitively, and the first match wins. Two sources with
    ''' the same file name in different folders therefore resolve to the same mapping.
    ''' </summary>
    Private Function GetReferenceUsingSourceFileName(ByVal fileName As String) As ReferenceInfo
        Dim referenceElement As ReferenceInfo = _
            (From r As ReferenceInfo In _copyInfo.References Where String.Equals(System.IO.Path.GetFileName(r.Source), fileName, StringComparison.InvariantCultureIgnoreCase)).FirstOrDefault()
        Return referenceElement
    End Function

    Private Function GetDocumentUsingSourceFileName(ByVal fileName As String) As DocumentInfo
        Dim documentElement As DocumentInfo = _
            (From d As DocumentInfo In _copyInfo.Documents Where String.Equals(System.IO.Path.GetFileName(d.SourcePath), fileName, StringComparison.InvariantCultureIgnoreCase)).FirstOrDefault()
        Return documentElement
    End Function

    Private Sub WriteXmlError(ByVal msg As String)
    End Sub

    ''' <summary>
    ''' Unselected components and standalone drawing entries are left as they are. Cut-list entries
    ''' get their custom properties written. Model entries, and the drawings attached to them, get
    ''' their references replaced.
    ''' </summary>
    Private Sub UpdateReferences(ByVal d As DocumentInfo)
        If Not IsSelectedForCopy(d.Component) Then Exit Sub
        If d.Type = DocumentInfoType.Drawing Then Exit Sub
        If d.Type = DocumentInfoType.CutListItem Then
            WriteCutListProperties(d)
        Else
            UpdateReferencesForDocument(d)
            For Each drawingInfo As DocumentInfo In d.Drawings
                UpdateReferencesForDocument(drawingInfo)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads references from the copy, which still names the original children after copying, then
    ''' opens the copy writable to replace each one. A reference with no replacement is only traced
    ''' and left unchanged. The Finally block saves and closes the document even when a replacement
    ''' throws.
    ''' </summary>
    Private Sub UpdateReferencesForDocument(ByVal d As DocumentInfo)
        Dim sourceReferences() As String = GetReferences(d.DestinationPath)
        Trace.WriteLine(String.Format("Updating references for source file '{0}' in destination path '{1}'", d.SourcePath, d.DestinationPath))
        Trace.Indent()
        Dim doc As ISwDMDocument14 = GetDoc(d.DestinationPath, False)
        Try
            For Each sourceReference As String In sourceReferences
                Dim originalReference As String = sourceReference
                Trace.WriteLine(String.Format("Processing child reference '{0}'", originalReference))
                Dim newReference As String = FindReplacementReference(originalReference)
                If String.IsNullOrEmpty(newReference) Then
                    Trace.WriteLine(String.Format("Could not find replacement reference. Document: {0} OriginalReference: {1}", d.DestinationPath, originalReference))
                Else
                    Trace.WriteLine(String.Format("Replace reference '{0}' with '{1}'", originalReference, newReference))
                    HackCallGetRef4(doc)
                    doc.ReplaceReference(originalReference, newReference)
                End If
            Next
        Finally
            SaveAndCloseDoc(doc)
        End Try
        Trace.Unindent()
    End Sub

    ''To call GetAllExternalReferences4 before using ReplaceReference sets change state or the
    ''ISwDMDocument16.ChangeState = SwDmDocumentChangeState.SwDmDocumentInSync
    Private Sub HackCallGetRef4(ByVal doc As ISwDMDocument14)
        Try
            Dim searchOpt As SwDMSearchOption = _application.GetSearchOptionObject()
            Dim filename As Object = Nothing
            Dim cList As Object = Nothing
            Dim eList As Object = Nothing
            doc.GetAllExternalReferences4(searchOpt, filename, cList, eList)
        Catch ex As Exception
            Throw New CopyModelStructureProcessorException("Could not read external references for: " & doc.FullName)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the reference's file name first among the mappings and then among the copied
    ''' documents. A document match overwrites a mapping match. Example: for "C:\Src\Bolt.SLDPRT", a
    ''' mapping to "C:\Lib\Bolt.SLDPRT" is replaced by a copied entry's "C:\Out\Bolt2.SLDPRT". An
    ''' empty result means no match.
    ''' </summary>
    Private Function FindReplacementReference(ByVal originalSourcePath As String) As String
        Dim newReference As String = String.Empty
        Dim fileName As String = System.IO.Path.GetFileName(originalSourcePath)
        Dim referenceElement As ReferenceInfo = GetReferenceUsingSourceFileName(fileName)
        If referenceElement IsNot Nothing Then
            newReference = referenceElement.Destination
        End If
        Dim documentElement As DocumentInfo = GetDocumentUsingSourceFileName(fileName)
        If documentElement IsNot Nothing Then
            newReference = documentElement.DestinationPath
        End If
        Return newReference
    End Function

    Protected Overrides Sub PreProcessComponent(ByVal component As SolbeLia.Cad.Component)
        MyBase.PreProcessComponent(component)
    End Sub

    ''' <summary>
    ''' Clears only the ReadOnly bit and keeps every other attribute. A failure is rethrown as a
    ''' CopyModelStructureProcessorException naming the path.
    ''' </summary>
    Private Sub RemoveReadOnly(ByVal path As String)
        Dim attributes As System.IO.FileAttributes = System.IO.File.GetAttributes(path)
        If (attributes And System.IO.FileAttributes.ReadOnly) = System.IO.FileAttributes.ReadOnly Then
            Try
                attributes = attributes And Not System.IO.FileAttributes.ReadOnly
                System.IO.File.SetAttributes(path, attributes)
            Catch ex As Exception
                Throw New CopyModelStructureProcessorException("Could not remove read-only attribute from: " & path)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns selected components whose parent is c by reference identity and whose Type equals
    ''' DrawingComponent exactly. Unlike IsDrawing, a drawing that carries extra flags is not
    ''' matched.
    ''' </summary>
    Private Function GetRelatedDrawings(ByVal c As Component) As Component()

        If Not _hasFlattenedComponents Then Return {}
        Dim relatedComponents As IEnumerable(Of Component) = _
            From cc As Component In FlattenedComponents Where cc.ParentComponent Is c And cc.Type = ComponentType.DrawingComponent

        Dim selectedRelatedComponents As New List(Of Component)
        For Each r As Component In relatedComponents
            If IsSelectedForCopy(r) Then selectedRelatedComponents.Add(r)
        Next
        Return selectedRelatedComponents.ToArray()

    End Function


    ''' <summary>
    ''' Reads the coerced file name, so it already carries the referenced document's extension when
    ''' the user typed none.
    ''' </summary>
    Protected Function GetProposedFileName(ByVal comp As Component) As String
        Return GetProposedNewFileName(comp.Data)
    End Function

    ''' <summary>
    ''' Opens the document read-only, lists every external reference, and closes it again before
    ''' returning. A Nothing result becomes an empty array, so callers can loop over it without a
    ''' check.
    ''' </summary>
    Private Function GetReferences(ByVal path As String) As String()
        Dim doc As ISwDMDocument14 = GetDoc(path, True)
        Dim references() As String = Nothing
        Try
            Dim searchOpt As SwDMSearchOption = _application.GetSearchOptionObject()
            Dim filename As Object = Nothing
            Dim cList As Object = Nothing
            Dim eList As Object = Nothing
            references = doc.GetAllExternalReferences4(searchOpt, filename, cList, eList)
            doc.CloseDoc()
        Finally
            doc = Nothing
        End Try
        If references Is Nothing Then references = {}
        Return references
    End Function

    Private Function GetDocType(ByVal component As Component) As SwDmDocumentType
        Select Case component.ReferencedDocument.Type
            Case SolbeLia.Interfaces.DocumentType.Part
                Return SwDmDocumentType.swDmDocumentPart
            Case SolbeLia.Interfaces.DocumentType.Assembly
                Return SwDmDocumentType.swDmDocumentAssembly
            Case SolbeLia.Interfaces.DocumentType.Drawing
                Return SwDmDocumentType.swDmDocumentDrawing
            Case Else
                Return SwDmDocumentType.swDmDocumentUnknown
        End Select
    End Function

    ''' <summary>
    ''' Chooses the document type from the file extension, compared case-insensitively through
    ''' ToUpper. Any other extension gives swDmDocumentUnknown. GetDoc uses this overload.
    ''' </summary>
    Private Function GetDocType(ByVal filePath As String) As SwDmDocumentType
        Dim fi As New IO.FileInfo(filePath)
        Select Case fi.Extension.ToUpper
            Case ".SLDPRT"
                Return SwDmDocumentType.swDmDocumentPart
            Case ".SLDASM"
                Return SwDmDocumentType.swDmDocumentAssembly
            Case ".SLDDRW"
                Return SwDmDocumentType.swDmDocumentDrawing
            Case Else
                Return SwDmDocumentType.swDmDocumentUnknown
        End Select
    End Function

    Protected Overrides Sub PostProcessComponent(ByVal component As SolbeLia.Cad.Component)
        MyBase.PostProcessComponent(component)
    End Sub

    ''' <summary>
    ''' Any open error other than None throws, including on read-only opens, even though the message
    ''' mentions a write. The TryCast yields Nothing when the returned object is not an
    ''' ISwDMDocument14.
    ''' </summary>
    Private Function GetDoc(ByVal path As String, ByVal allowReadOnly As Boolean) As ISwDMDocument14
        Dim openError As SwDmDocumentOpenError = 0
        Dim doc As ISwDMDocument14 = TryCast(_application.GetDocument(path, _
                                                                      GetDocType(path), _
                                                                      allowReadOnly, _
                                                                      openError), ISwDMDocument14)
        If openError <> SwDmDocumentOpenError.swDmDocumentOpenErrorNone Then
            Throw New CopyModelStructureProcessorException(String.Format("Could not open document '{0}' for write operation.", path))
        End If
        Return doc
    End Function

    ''' <summary>
    ''' Finds the cut-list item in the copied part whose name exactly equals the component's Title.
    ''' Names already present, compared case-insensitively, are updated; all others are added as
    ''' text. Every variable is written, not only the filtered set. When no item matches, nothing
    ''' changes but the document is still saved and closed.
    ''' </summary>
    Private Sub WriteCutListProperties(ByVal d As DocumentInfo)
        Dim openError As SwDmDocumentOpenError = 0
        Dim cutListItemName As String = d.Component.Title
        Dim doc As ISwDMDocument14 = GetDoc(d.DestinationPath, False)
        Try
            Dim cutItem As ISwDMCutListItem2 = Nothing
            For Each itm As Object In doc.GetCutListItems2()
                Dim cutItmObj As ISwDMCutListItem2 = TryCast(itm, ISwDMCutListItem2)
                If cutItmObj IsNot Nothing Then
                    If cutItmObj.Name = cutListItemName Then
                        cutItem = cutItmObj
                        Exit For
                    End If
                End If
            Next
            If cutItem IsNot Nothing Then
                Dim existingPropertyNames As New List(Of String)
                Dim propertyNames As Object = cutItem.GetCustomPropertyNames()
                If propertyNames Is Nothing Then
                    propertyNames = {}
                Else
                    For Each property_Name As String In DirectCast(propertyNames, String())
                        existingPropertyNames.Add(property_Name.ToUpper())
                    Next
                End If
                Dim newProperties As New List(Of VariableInfo)
                Dim modifyProperties As New List(Of VariableInfo)
                For Each v As VariableInfo In d.Variables
                    If existingPropertyNames.Contains(v.Name.ToUpper()) Then
                        modifyProperties.Add(v)
                    Else
                        newProperties.Add(v)
                    End If
                Next
                For Each v As VariableInfo In newProperties
                    cutItem.AddCustomProperty(v.Name, SwDmCustomInfoType.swDmCustomInfoText, v.Value)
                Next
                For Each v As VariableInfo In modifyProperties
                    cutItem.SetCustomProperty(v.Name, v.Value)
                Next
            End If
        Finally
            If doc IsNot Nothing Then SaveAndCloseDoc(doc)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes, in every configuration, the custom properties whose names match one of the given
    ''' names, compared case-insensitively. Other properties are kept. The document is saved and
    ''' closed even when a deletion throws.
    ''' </summary>
    Private Sub ClearConfigurationProperties(ByVal path As String, ByVal propertyNames() As String)
        Trace.WriteLine(String.Format("Clearing configuration specific properties from document {0}:", path))
        Dim doc As ISwDMDocument14 = GetDoc(path, False)
        Try
            For Each configName As String In DirectCast(doc.ConfigurationManager.GetConfigurationNames(), Array)
                Trace.WriteLine(String.Format("Configuration: {0}", configName))
                Dim config As ISwDMConfiguration = doc.ConfigurationManager.GetConfigurationByName(configName)
                Dim modProperties As New List(Of String)
                Dim existingProperties As New List(Of String)
                Dim existingPropertyNames As Object = config.GetCustomPropertyNames()
                If existingPropertyNames IsNot Nothing Then
                    For Each n As String In DirectCast(existingPropertyNames, String())
                        existingProperties.Add(n.ToUpper)
                    Next
                End If
                For Each newPropertyName As String In propertyNames
                    If existingProperties.Contains(newPropertyName.ToUpper()) Then
                        modProperties.Add(newPropertyName)
                    End If
                Next
                For Each modName As String In modProperties
                    Trace.WriteLine(String.Format("Deleting: {0}", modName))
                    config.DeleteCustomProperty(modName)
                Next
            Next
        Finally
            SaveAndCloseDoc(doc)
        End Try
    End Sub

    ''' <summary>
    ''' Writes each effective parameter through the session service and saves after each one, the
    ''' same sequence Terminate runs for documents open in the session.
    ''' </summary>
    Private Sub WriteOnlineProperties(ByVal d As DocumentInfo)
        For Each param As VariableInfo In GetActualParames(d)
            _documentOperationService.SetModelParameterValue2(d.DestinationPath, param.Name, param.Value, ClearConfigurationSpecificProperties)
            _documentOperationService.SaveDocument2(d.DestinationPath)
        Next
    End Sub

    ''' <summary>
    ''' Keeps one variable per name. A name with a single entry is kept as is. A name with several
    ''' entries keeps its first model-level entry, and is dropped when every entry is
    ''' configuration-specific. Example: "Mass" with configurations "" and "A" keeps the "" value,
    ''' while "Color" in "A" and "B" is dropped. Distinct is case-sensitive but grouping is not, so
    ''' "mass" and "Mass" can add the same model value twice.
    ''' </summary>
    Private Function GetActualParames(ByVal d As DocumentInfo) As IEnumerable(Of VariableInfo)
        Dim parameters As List(Of VariableInfo) = d.Variables
        Dim realParams As New List(Of VariableInfo)
        For Each paramName As String In (From pt As VariableInfo In parameters Select pt.Name).Distinct()
            Dim relatedParams As IEnumerable(Of VariableInfo) = From p As VariableInfo In parameters _
                            Where String.Equals(p.Name, paramName, StringComparison.InvariantCultureIgnoreCase)
            If relatedParams.Count = 1 Then
                realParams.Add(relatedParams.ElementAt(0))
            Else
                Dim modelParams As IEnumerable(Of VariableInfo) = From p As VariableInfo In relatedParams Where String.IsNullOrEmpty(p.Configuration)
                If modelParams.Count > 0 Then realParams.Add(modelParams.ElementAt(0))
            End If
        Next
        Return realParams
    End Function

    ''' <summary>
    ''' When configuration properties are to be cleared, the copy is opened and saved once for that
    ''' step and then opened again here. Existing names, compared case-insensitively, are deleted
    ''' and re-added rather than set, so every written property ends up as a text property.
    ''' </summary>
    Private Sub WriteProperties(ByVal d As DocumentInfo)
        Dim parameters As List(Of VariableInfo) = d.Variables
        Dim parameterNames As IEnumerable(Of String) = (From p As VariableInfo In parameters Select p.Name).Distinct()
        If ClearConfigurationSpecificProperties Then
            ClearConfigurationProperties(d.DestinationPath, parameterNames.ToArray())
        End If

        Dim doc As ISwDMDocument14 = GetDoc(d.DestinationPath, False)

        Try
            Dim realParams As IEnumerable(Of VariableInfo) = GetActualParames(d)
            Trace.WriteLine(String.Format("Writing properties for document '{0}':", doc.FullName))
            Trace.Indent()
            For Each paramInfo As VariableInfo In realParams
                Trace.WriteLine(String.Format("{0} = {1} ({2})", paramInfo.Name, paramInfo.Value, IIf(String.IsNullOrEmpty(paramInfo.Configuration), "Model", paramInfo.Configuration)))
            Next
            Trace.Unindent()

            Dim existingProperties As New List(Of String)
            Dim existingPropertyNames As Object = doc.GetCustomPropertyNames()
            If existingPropertyNames Is Nothing Then
                existingPropertyNames = {}
            Else
                For Each n As String In DirectCast(existingPropertyNames, String())
                    existingProperties.Add(n.ToUpper)
                Next
            End If
            Dim newParams As New List(Of VariableInfo)
            Dim modifyParams As New List(Of VariableInfo)
            For Each p As VariableInfo In realParams
                If existingProperties.Contains(p.Name.ToUpper()) Then
                    modifyParams.Add(p)
                Else
                    newParams.Add(p)
                End If
            Next
            Trace.Indent()
            For Each p As VariableInfo In newParams
                doc.AddCustomProperty(p.Name, SwDmCustomInfoType.swDmCustomInfoText, p.Value)
            Next
            For Each p As VariableInfo In modifyParams
                doc.DeleteCustomProperty(p.Name)
                doc.AddCustomProperty(p.Name, SwDmCustomInfoType.swDmCustomInfoText, p.Value)
            Next
            Trace.Unindent()
        Finally
            SaveAndCloseDoc(doc)
        End Try

    End Sub

    ''' <summary>
    ''' The document is always saved first and then closed, with close errors ignored. A failed save
    ''' throws only after the close, with the error code and the document's FullName in the message.
    ''' A Nothing document does nothing.
    ''' </summary>
    Private Sub SaveAndCloseDoc(ByVal doc As ISwDMDocument14)
        If doc IsNot Nothing Then
            Dim saveResult As SwDmDocumentSaveError = 0
            saveResult = doc.Save()
            Try
                doc.CloseDoc()
            Catch ex As Exception
            End Try
            If saveResult <> SwDmDocumentSaveError.swDmDocumentSaveErrorSuccess Then
                Throw New CopyModelStructureProcessorException(String.Format("Error '{0}' when saving document '{1}'", saveResult.ToString(), doc.FullName))
            End If
        End If
    End Sub

    Public Overrides Function CreateUserInterface() As System.Windows.UIElement
        Return New CopyModelStructureProcessorUI()
    End Function

    ''' <summary>
    ''' Returning False for every component declines per-component pre-processing. The copy work
    ''' runs as a whole in Initialize and Terminate.
    ''' </summary>
    Protected Overrides Function ShouldPostProcessComponent(ByVal component As Component) As Boolean
        Return False
    End Function

    Protected Overrides Function ShouldPreProcessComponent(ByVal component As Component) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Returning False stops traversal into children. FlattenedComponents already lists every
    ''' component that the copy needs.
    ''' </summary>
    Protected Overrides Function ShouldProcessChildComponents(ByVal component As Component) As Boolean
        Return False
    End Function
End Class
