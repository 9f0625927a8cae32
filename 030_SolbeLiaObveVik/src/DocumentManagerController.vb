' Keeps a component list in step with the active document and mirrors selection between that list
' and a selection service, for modes that work with document managers. When the mode activates or
' the active document changes, UpdateActiveDocument is queued on the dispatcher. It builds a
' RootComponent from the document's active configuration, flattens it according to FlattenMode and
' the include flags, and refills the shared "RootComponents" resource, whose change events drive
' the overridable per-component handler hooks. SelectedComponents and _selections are copied into
' each other by handlers that detach themselves while copying. Script and processor commands are
' built from this mode's entry in the profile XML.
Imports System.Collections.ObjectModel
Imports Cw = SolbeLia
Imports System.Collections.Specialized
Imports System.Text
Imports System.Windows
Imports System.Windows.Threading
Imports SolbeLia.Interfaces

''' <summary>
''' This is used by modes which uses DocumentManagers like ToolingMode.
''' </summary>
Partial Public Class DocumentManagerController
    Inherits SolbeLia.ObveVik.Controllers.ResourceController


#Region "Enumerations"
    ''' <summary>
    ''' Chooses how UpdateActiveDocument flattens the root component. TableMode uses FlattenOld and
    ''' keeps every flattened entry. Both copy modes call Flatten and then merge entries that share
    ''' a document path; they differ only in whether suppressed child components are included.
    ''' </summary>
    Public Enum FlatteningMode
        TableMode
        CopyMode
        CopyModeOmitSuppressedComponents
    End Enum
#End Region


#Region "Dependency properties"
    ''' <summary>
    ''' Passed as the drawings flag to both FlattenOld and Flatten. Changing it takes effect only on
    ''' the next UpdateActiveDocument.
    ''' </summary>
    Public Shared ReadOnly IncludeDrawingsProperty As DependencyProperty = _
        DependencyProperty.Register("IncludeDrawings", GetType(Boolean), GetType(DocumentManagerController), New FrameworkPropertyMetadata(False))

    ''' <summary>
    ''' Passed only to Flatten, so it has no effect in TableMode.
    ''' </summary>
    Public Shared ReadOnly IncludeCutListItemsProperty As DependencyProperty = _
        DependencyProperty.Register("IncludeCutListItems", GetType(Boolean), GetType(DocumentManagerController), New FrameworkPropertyMetadata(True))

    ''' <summary>
    ''' The metadata gives no default, so the registered default is the enum's zero value,
    ''' TableMode, which the constructor also sets explicitly.
    ''' </summary>
    Public Shared ReadOnly FlattenModeProperty As DependencyProperty = _
        DependencyProperty.Register("FlattenMode", GetType(FlatteningMode), GetType(DocumentManagerController), New FrameworkPropertyMetadata())

    ''' <summary>
    ''' Used only by the two copy modes; TableMode always passes False in that position of
    ''' FlattenOld.
    ''' </summary>
    Public Shared ReadOnly FlattenComponentHierarchyProperty As DependencyProperty = _
        DependencyProperty.Register("FlattenComponentHierarchy", GetType(Boolean), GetType(DocumentManagerController), New FrameworkPropertyMetadata(True))
#End Region

    ''' <summary>
    ''' The root collection is taken from the container's "RootComponents" resource, so
    ''' _rootComponents and the collection that UpdateActiveDocument refills are the same object.
    ''' Setting SelectedComponents here raises OnPropertyChanged. At this point AddHandlers returns
    ''' early because the controller is not initialized yet.
    ''' </summary>
    Friend Sub New(ByVal container As Resources.ResourceContainer, ByVal modeId As String)
        MyBase.New(container, modeId)
        SetValue(SelectedComponentsProperty, New Cw.Interfaces.SelectionCollection)
        _rootComponents = ResourceContainer.Resources("RootComponents")
        IncludeDrawings = False
        IncludeCutListItems = True
        FlattenMode = FlatteningMode.TableMode
    End Sub

    ''' <summary>
    ''' The selection provider and active-document events are switched off here. Activate turns the
    ''' provider back on, so selection flows only while the mode is active.
    ''' </summary>
    Protected Overrides Sub Initialize()
        MyBase.Initialize()

        Dim selectionProvider As Interfaces.ISelectionProvider = ResourceContainer.Resources("SelectionProvider")
        selectionProvider.IsEnabled = False

        Dim activeDocumentService As IActiveDocumentService = ResourceContainer.Resources("ActiveDocumentService")
        activeDocumentService.RaiseEvents = False

        _selectionProvider = ResourceContainer.Resources("SelectionProvider")

        ' Hooks the selection and active-document events. This has to follow MyBase.Initialize,
        ' because AddHandlers does nothing until IsInitialized is set.
        AddHandlers()

        SelectedItemProxy.Selections = SelectedComponents
    End Sub

    ''' <summary>
    ''' Handlers are detached before the root components are removed. ToArray takes a snapshot, so
    ''' the collection can be changed while looping over it.
    ''' </summary>
    Public Overrides Sub Terminate()
        RemoveHandlers()
        For Each c In _rootComponents.ToArray
            _rootComponents.Remove(c)
            RemoveComponentEventHandlers(c)
        Next
        _selectionProvider = Nothing
        ' The command collection is disposed and dropped, so the controller cannot be reused after
        ' Terminate.
        _contextMenuCommands.Dispose()
        _contextMenuCommands = Nothing
        MyBase.Terminate()
    End Sub

    Protected Overrides Sub Activate()
        MyBase.Activate()
        ' The rebuild is posted rather than called, so it runs after activation has finished and
        ' on the dispatcher thread that owns the dependency properties.
        Dispatcher.BeginInvoke(DispatcherPriority.Normal, New Action(AddressOf UpdateActiveDocument))
        _selectionProvider.IsEnabled = True
    End Sub

    Protected Overrides Sub Disactivate()
        MyBase.Disactivate()
        _selectionProvider.IsEnabled = False
    End Sub

#Region "Properties/events which affect part tree update"
    ''' <summary>
    ''' CLR wrapper over IncludeDrawingsProperty; GetValue returns Object and is converted to
    ''' Boolean on return.
    ''' </summary>
    Public Property IncludeDrawings() As Boolean
        Get
            Return GetValue(IncludeDrawingsProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(IncludeDrawingsProperty, value)
        End Set
    End Property

    Public Property IncludeCutListItems() As Boolean
        Get
            Return GetValue(IncludeCutListItemsProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(IncludeCutListItemsProperty, value)
        End Set
    End Property

    Public Property FlattenMode() As FlatteningMode
        Get
            Return GetValue(FlattenModeProperty)
        End Get
        Set(ByVal value As FlatteningMode)
            SetValue(FlattenModeProperty, value)
        End Set
    End Property

    Public Property FlattenComponentHierarchy() As Boolean
        Get
            Return GetValue(FlattenComponentHierarchyProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(FlattenComponentHierarchyProperty, value)
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Declared WithEvents, so _rootComponents_CollectionChanged receives every add and remove made
    ''' on the shared root collection.
    ''' </summary>
    Private WithEvents _rootComponents As Cad.ComponentCollection
    ''' <summary>
    ''' We work from only one(?) root component
    ''' </summary>
    Protected ReadOnly Property RootComponents() As Cad.ComponentCollection
        Get
            Return _rootComponents
        End Get
    End Property

    ''' <summary>
    ''' Enabled only between Activate and Disactivate; _selections_CollectionChanged also reads its
    ''' first selection.
    ''' </summary>
    Private WithEvents _selectionProvider As Interfaces.ISelectionProvider
    ''' <summary>
    ''' Holds the selection-info side of the selection mirror. Items added here are mapped back to
    ''' components and put into SelectedComponents, and the reverse also happens.
    ''' </summary>
    Private WithEvents _selections As New Interfaces.SelectionInfoCollection

    ''' <summary>
    ''' Stays set from RunUserDefinedProcessor until the processor raises Terminated. While it is
    ''' set, CanRunUserDefinedProcessor returns False, so only one user processor runs at a time.
    ''' </summary>
    Private WithEvents _currentlyRunningProcessor As Cad.ComponentProcessor
    ''' <summary>
    ''' Currently user defined processor that has been started.
    ''' </summary>
    Protected ReadOnly Property CurrentlyRunningProcessor() As Cad.ComponentProcessor
        Get
            Return _currentlyRunningProcessor
        End Get
    End Property

    ''' <summary>
    ''' Root component
    ''' </summary>
    Public ReadOnly Property RootComponent() As Cad.Component
        Get
            Return _rootComponent
        End Get
    End Property
    ''' <summary>
    ''' Replaced on every UpdateActiveDocument that has a non-empty active document name. It is the
    ''' tree used to map selections back to components and the target handed to processors.
    ''' </summary>
    Private _rootComponent As Cad.Component

    ''' <summary>
    ''' Filled by InitializeScriptCommands and disposed in Terminate.
    ''' </summary>
    Private _contextMenuCommands As New Controllers.ResourceControllerCommandCollection
    ''' <summary>
    ''' Context menu commands.
    ''' </summary>
    Public ReadOnly Property ContextMenuCommands() As Controllers.ResourceControllerCommandCollection
        Get
            Return _contextMenuCommands
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds the root component list from the active document. It returns without changes if
    ''' there is no active document service or no "RootComponents" resource. Otherwise it clears the
    ''' collection, so an empty document name leaves the list empty. OnActiveDocumentUpdated is
    ''' still called at the end.
    ''' </summary>
    Private Sub UpdateActiveDocument()
        Try
            If ActiveDocumentService Is Nothing OrElse Not ResourceContainer.Resources.Contains("RootComponents") Then Return
            Dim activeDocumentName As String = ActiveDocumentService.ActiveDocumentName
            Dim rootComponentCollection As Cad.ComponentCollection = ResourceContainer.Resources("RootComponents")
            ' Clearing the shared collection raises its change event before the new components are
            ' added.
            rootComponentCollection.Clear()

            Dim newComponents As New List(Of Cad.Component)
            If Not String.IsNullOrEmpty(activeDocumentName) Then
                Dim doc As Cad.Document = Documents(activeDocumentName)
                Dim configuration As Cad.Configuration = doc.ActiveConfiguration
                ' The new root is built from the document's current active configuration, so a
                ' configuration switch shows up on the next rebuild.
                _rootComponent = New Cad.RootComponent(doc, doc.ActiveConfiguration)

                'Debug code
                If 1 Then
                    Dim components As Cad.ComponentCollection = Nothing
                    If FlattenMode = FlatteningMode.TableMode Then
                        'Ibox Parts grid shows everything as if it was flat even if it is sub-assembly structure.
                        components = _rootComponent.FlattenOld(IncludeDrawings, False, AddressOf FlatteningComponentCallback)
                        For Each c In components
                            ' Each flattened entry and its whole subtree get the root's current
                            ' setting, which TableMode does not change.
                            SetIncludeSuppressedChildComponents(c, _rootComponent.IncludeSuppressedChildComponents)
                            newComponents.Add(c)
                        Next
                    ElseIf FlattenMode = FlatteningMode.CopyMode Then
                        Dim serviceContainer As Interfaces.ServiceContainer = ResourceContainer.Resources("ServiceContainer")
                        Dim opService As Interfaces.IDocumentOperationService = serviceContainer.GetService(GetType(Interfaces.IDocumentOperationService))
                        ' When the referenced document still has lightweight components, the user
                        ' is told and the method leaves the Try early. In that case the collection
                        ' stays cleared and OnActiveDocumentUpdated is not called.
                        If opService.GetLightweightCount(_rootComponent.ReferencedDocument) > 0 Then
                            Dim sb As New StringBuilder
                            MessageBox.Show("All lightweight components in an assembly must be resolved before copy operation.",
                                            "Copy", MessageBoxButton.OK, MessageBoxImage.Information)
                            Exit Sub
                        End If
                        ' This is set before Flatten so that suppressed children take part in
                        ' flattening. It is also pushed into each subtree afterwards.
                        _rootComponent.IncludeSuppressedChildComponents = True
                        components = _rootComponent.Flatten(IncludeDrawings, FlattenComponentHierarchy, AddressOf FlatteningComponentCallback, IncludeCutListItems)
                        'HAKKUROINTI
                        Dim toAdd As List(Of Cad.Component) = DoHakkurointiOnFlattenedComponents(components)
                        For Each c In toAdd
                            SetIncludeSuppressedChildComponents(c, _rootComponent.IncludeSuppressedChildComponents)
                            newComponents.Add(c)
                        Next
                    ElseIf FlattenMode = FlatteningMode.CopyModeOmitSuppressedComponents Then
                        ' Same path as CopyMode but with suppressed children left out, and without
                        ' the lightweight check.
                        _rootComponent.IncludeSuppressedChildComponents = False
                        components = _rootComponent.Flatten(IncludeDrawings, FlattenComponentHierarchy, AddressOf FlatteningComponentCallback, IncludeCutListItems)
                        'HAKKUROINTI
                        Dim toAdd As List(Of Cad.Component) = DoHakkurointiOnFlattenedComponents(components)
                        For Each c In toAdd
                            SetIncludeSuppressedChildComponents(c, _rootComponent.IncludeSuppressedChildComponents)
                            newComponents.Add(c)
                        Next
                    End If
                Else
                    newComponents.Add(_rootComponent)
                End If
            End If

            ' Components are added one at a time, so each add raises the collection event that
            ' calls AddComponentEventHandlers.
            For Each c In newComponents
                rootComponentCollection.Add(c)
            Next

            Trace.WriteLine("Read components:")
            Trace.Indent()
            For Each component In rootComponentCollection
                Trace.WriteLine(String.Format("{0} = {1}", component.Title, component.ReferencedDocument.FullPath))
            Next
            Trace.Unindent()

            OnActiveDocumentUpdated()

        Catch ex As ObjectDisposedException
            Trace.WriteLine(ex.Message)
            Trace.WriteLine(ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Groups the flattened components by referenced file path, keeping the first-seen order of the
    ''' paths, and returns one representative per path. The representative is the first entry for
    ''' that path. It is marked not suppressed if any entry with that path is not suppressed.
    ''' Example: entries A (suppressed), A (not suppressed) and B give two results: the first A with
    ''' IsSuppressed set False, then B.
    ''' </summary>
    Private Function DoHakkurointiOnFlattenedComponents(ByVal needsToBeHakkured As Cad.ComponentCollection) As List(Of Cad.Component)
        'HAKKUROINTI! A weird term used where I come from. In this case, if a part
        'appears many times, it is grouped together in one component and the number of pieces is shown.
        Dim related As New List(Of Cad.Component)
        For Each locator In (From nbh In needsToBeHakkured
                             Select nbh.ReferencedDocument.FullPath).Distinct
            Dim theLocator As String = locator
            ' The query runs again each time it is enumerated. It is read twice, once for First
            ' and once in the loop.
            Dim theOnes = From nbh In needsToBeHakkured
                          Where nbh.ReferencedDocument.FullPath = theLocator
            Dim [set] As Cad.Component = theOnes.First
            For Each one In theOnes
                If Not one.IsSuppressed Then
                    [set].IsSuppressed = False
                    Exit For
                End If
            Next
            related.Add([set])
        Next
        Return related
    End Function

    ''' <summary>
    ''' Recursively applies the flag to the component and all its descendants, depth first.
    ''' </summary>
    Protected Sub SetIncludeSuppressedChildComponents(ByVal component As Cad.Component, ByVal includeSuppressedComponents As Boolean)
        component.IncludeSuppressedChildComponents = includeSuppressedComponents
        For Each child In component.ChildComponents
            SetIncludeSuppressedChildComponents(child, includeSuppressedComponents)
        Next
    End Sub

    ''' <summary>
    ''' Hook for subclasses that runs after the root collection has been refilled.
    ''' </summary>
    Protected Overridable Sub OnActiveDocumentUpdated()
    End Sub

    ''' <summary>
    ''' Passed to FlattenOld and Flatten as the per-component callback; it does nothing here.
    ''' </summary>
    Protected Overridable Sub FlatteningComponentCallback(ByVal c As Cad.Component)
    End Sub

    Private Sub _activeDocumentService_ActiveDocumentChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Posted to the dispatcher because the change event may arrive on another thread or during
        ' the service's own update.
        Dispatcher.BeginInvoke(DispatcherPriority.Normal, New Action(AddressOf UpdateActiveDocument))
    End Sub

#Region "Document modification commands"
    Protected Sub CommitParameterValues()
        ' The "Documents" resource must be a DocumentCollection. Otherwise TryCast yields Nothing
        ' and the next call throws.
        Dim documents As Cad.DocumentCollection = TryCast(ResourceContainer.Resources("Documents"), Cad.DocumentCollection)
        documents.CommitChanges()
    End Sub

    Protected Sub ResetParameterValues()
        Dim documents As Cad.DocumentCollection = TryCast(ResourceContainer.Resources("Documents"), Cad.DocumentCollection)
        documents.ResetChanges()
    End Sub
#End Region

#Region "User defined processor"
    ''' <summary>
    ''' The parameter is stored without a type check, so anything other than a ComponentProcessor
    ''' fails on assignment. A Nothing parameter just clears the field.
    ''' </summary>
    Protected Sub RunUserDefinedProcessor(ByVal parameter As Object)
        Trace.WriteLine("Running user defined processor")
        _currentlyRunningProcessor = parameter
        If _currentlyRunningProcessor IsNot Nothing Then
            _currentlyRunningProcessor.Start(ResourceContainer, _rootComponent)
        End If
    End Sub

    ''' <summary>
    ''' Returns False for a missing parameter or while another processor is still running. Otherwise
    ''' it defers to the processor's own CanRun.
    ''' </summary>
    Protected Function CanRunUserDefinedProcessor(ByVal parameter As Object) As Boolean
        If parameter Is Nothing Then
            Return False
        ElseIf _currentlyRunningProcessor IsNot Nothing Then
            Return False
        Else
            Return DirectCast(parameter, Cad.ComponentProcessor).CanRun()
        End If
    End Function

    ''' <summary>
    ''' Reached through WithEvents; clearing the field lets CanRunUserDefinedProcessor allow a new
    ''' run.
    ''' </summary>
    Private Sub _currentlyRunningProcessor_Terminated(ByVal sender As Object, ByVal e As EventArgs) Handles _currentlyRunningProcessor.Terminated
        _currentlyRunningProcessor = Nothing
    End Sub
#End Region

#Region "Open document command"
    Protected Sub OpenDocument(ByVal parameter As Object)
        ' Opens the referenced document of the first selected component only. CanOpenDocument
        ' makes sure there is at least one selection.
        DirectCast(SelectedComponents.First, Cad.Component).ReferencedDocument.Open()
    End Sub

    Protected Function CanOpenDocument(ByVal parameter As Object) As Boolean
        If SelectedComponents Is Nothing OrElse SelectedComponents.Count = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
#End Region

#Region "Other commands"
    ''' <summary>
    ''' Context menu commands are built after the base commands.
    ''' </summary>
    Protected Overrides Sub InitializeCommands()
        MyBase.InitializeCommands()
        InitializeContextMenuCommands()
    End Sub

    Protected Overridable Sub InitializeContextMenuCommands()
        Trace.WriteLine("Initializing context menu commands...")

        InitializeScriptCommands()

    End Sub

    ''' <summary>
    ''' Finds the first DocumentManagerMode under the profile's Modes element whose Id equals
    ''' ModeId. For each of its ScriptAction references it looks up the ScriptActionDefinition with
    ''' that Id in the profile's Script element. A matched reference becomes a context menu command;
    ''' unmatched references are skipped. If the profile has no Modes element, First throws.
    ''' </summary>
    Protected Overridable Sub InitializeScriptCommands()
        Dim obveVikNamespace As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.5.10.0.xsd")
        Dim modesName As XName = obveVikNamespace.GetName("Modes")
        Dim modeName As XName = obveVikNamespace.GetName("DocumentManagerMode")
        Dim attributeNamespace As XNamespace = XNamespace.Get("")
        Dim idAttributeName As XName = attributeNamespace.GetName("Id")

        Dim scriptHostNamespace As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/Scripting/ScriptHost.1.1.0.xsd")
        Dim scriptActionsName As XName = scriptHostNamespace.GetName("ScriptActions")
        Dim scriptActionName As XName = scriptHostNamespace.GetName("ScriptAction")
        Dim scriptActionDefinitionsName As XName = scriptHostNamespace.GetName("ScriptActionDefinitions")
        Dim scriptActionDefinitionName As XName = scriptHostNamespace.GetName("ScriptActionDefinition")
        Dim scriptActionRefAttributeName As XName = attributeNamespace.GetName("ScriptActionRef")

        Dim scriptActionElements As IEnumerable(Of XElement) = (From e In CType(ResourceContainer.Profile.DocumentElement, XElement).Elements(modesName).First.Elements(modeName)
                                                                Where CStr(e.Attribute(idAttributeName)) = ModeId
                                                                Select e)
        If scriptActionElements.Count > 0 Then
            Dim scriptActionsElement As XElement = scriptActionElements.First
            Dim scriptActionElement As IEnumerable(Of XElement) = scriptActionsElement.Elements(scriptActionsName).Elements(scriptActionName)
            If scriptActionElement.Count > 0 Then
                For Each e In scriptActionElement
                    ' If several definitions share an Id, only the first is used.
                    Dim scriptActionDefinitionElements As IEnumerable(Of XElement) = (From definitionElement In CType(ResourceContainer.Profile.Script, XElement).Elements(scriptActionDefinitionsName).Elements(scriptActionDefinitionName)
                                                                                     Where CStr(definitionElement.Attribute(attributeNamespace.GetName("Id"))) = CStr(e.Attribute(scriptActionRefAttributeName))
                                                                                     Select definitionElement)
                    If scriptActionDefinitionElements.Count > 0 Then
                        Dim scriptActionDefinitionElement As XElement = scriptActionDefinitionElements.First
                        ContextMenuCommands.Add(New ExecuteScriptActionCommand(Me, scriptActionDefinitionElement))
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same lookup as InitializeScriptCommands, but for ComponentProcessor references. Here the
    ''' definitions are searched directly under the profile's document element. Each match is turned
    ''' into a processor by the factory and added to the main Commands collection, not the context
    ''' menu.
    ''' </summary>
    Protected Sub InitializeProcessorCommands()
        Dim obveVikNamespace As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.5.10.0.xsd")
        Dim modesName As XName = obveVikNamespace.GetName("Modes")
        Dim modeName As XName = obveVikNamespace.GetName("DocumentManagerMode")
        Dim attributeNamespace As XNamespace = XNamespace.Get("")
        Dim idAttributeName As XName = attributeNamespace.GetName("Id")

        Dim processorNamespace As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/Cad/DocumentManager.1.2.0.xsd")
        Dim processorsName As XName = processorNamespace.GetName("ComponentProcessors")
        Dim processorName As XName = processorNamespace.GetName("ComponentProcessor")
        Dim processorDefinitionsName As XName = processorNamespace.GetName("ComponentProcessorDefinitions")
        Dim processorDefinitionName As XName = processorNamespace.GetName("ComponentProcessorDefinition")
        Dim processorRefAttributeName As XName = attributeNamespace.GetName("ComponentProcessorRef")

        Dim processorElements As IEnumerable(Of XElement) = (From e In CType(ResourceContainer.Profile.DocumentElement, XElement).Elements(modesName).First.Elements(modeName)
                                                             Where CStr(e.Attribute(idAttributeName)) = ModeId
                                                             Select e)


        If processorElements.Count > 0 Then
            Dim processorsElement As XElement = processorElements.First
            Dim processorElement As IEnumerable(Of XElement) = processorsElement.Elements(processorsName).Elements(processorName)
            If processorElement.Count > 0 Then
                For Each e In processorElement
                    Dim pdes As IEnumerable(Of XElement) = (From definitionElement In CType(ResourceContainer.Profile.DocumentElement, XElement).Elements(processorDefinitionsName).Elements(processorDefinitionName)
                                                            Where CStr(definitionElement.Attribute(idAttributeName)) = CStr(e.Attribute(processorRefAttributeName))
                                                            Select definitionElement)
                    If pdes.Count > 0 Then
                        Dim processorDefinitionElement As XElement = pdes.First
                        Dim processor As Cad.ComponentProcessor = Cad.ComponentProcessorFactory.CreateProcessor(processorDefinitionElement)
                        Commands.Add(New RunComponentProcessorCommand(Me, processor))
                    End If
                Next
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Does nothing before initialization. Each call adds one more subscription, so every call must
    ''' be paired with RemoveHandlers.
    ''' </summary>
    Private Sub AddHandlers()
        If Not IsInitialized Then Return
        AddHandler SelectedComponents.CollectionChanged, AddressOf SelectedComponents_CollectionChanged
        AddHandler _selections.CollectionChanged, AddressOf _selections_CollectionChanged
        AddHandler ActiveDocumentService.ActiveDocumentChanged, AddressOf _activeDocumentService_ActiveDocumentChanged
    End Sub

    ''' <summary>
    ''' Unlike AddHandlers, this has no initialization guard.
    ''' </summary>
    Private Sub RemoveHandlers()
        RemoveHandler SelectedComponents.CollectionChanged, AddressOf SelectedComponents_CollectionChanged
        RemoveHandler _selections.CollectionChanged, AddressOf _selections_CollectionChanged
        RemoveHandler ActiveDocumentService.ActiveDocumentChanged, AddressOf _activeDocumentService_ActiveDocumentChanged
    End Sub

#Region "Implementation of the selection tracking system"
    ''' <summary>
    ''' Copies grid selection changes into _selections. It detaches all handlers first, so the
    ''' resulting change on _selections does not feed back into SelectedComponents, and reattaches
    ''' them in Finally even when an exception is rethrown.
    ''' </summary>
    Private Sub SelectedComponents_CollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
        RemoveHandlers()
        Try
            If e.NewItems IsNot Nothing Then
                'Add each added selection to the selections collection of the selection provider service.
                For Each item As Cad.Component In e.NewItems
                    ' Components without selection info have no counterpart in the selection
                    ' service and are skipped.
                    Dim info As Interfaces.ISelectionInfo = item.Info
                    If info IsNot Nothing Then
                        Trace.WriteLine(String.Format("Selection {0} ({1}) was selected in GridView", info.Name, info.Type))
                        ' The Contains checks keep _selections free of duplicates when the same
                        ' info is added twice.
                        If Not _selections.Contains(info) Then
                            _selections.Add(info)
                        End If
                    End If
                Next
            End If
            If e.OldItems IsNot Nothing Then
                'Remove each removed selection from the selections collection of the selection provider service.
                For Each item As Cad.Component In e.OldItems
                    Dim info As Interfaces.ISelectionInfo = item.Info
                    If info IsNot Nothing Then
                        Trace.WriteLine(String.Format("Selection {0} ({1}) was un-selected in GridView", info.Name, info.Type))
                        If _selections.Contains(info) Then
                            _selections.Remove(info)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            Throw
        Finally
            AddHandlers()
        End Try
    End Sub

    ''' <summary>
    ''' The reverse direction: maps each selection info to a component in the current root tree and
    ''' adds it to or removes it from SelectedComponents. This is ignored until a root component
    ''' exists. Infos that GetSelectedComponent cannot map to a component are skipped.
    ''' </summary>
    Private Sub _selections_CollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
        If _rootComponent Is Nothing Then Return
        RemoveHandlers()
        Try
            If e.NewItems IsNot Nothing Then
                For Each info As Interfaces.ISelectionInfo In e.NewItems
                    Trace.WriteLine(String.Format("Selection {0} ({1}) was selected in SW", info.Name, info.Type))
                    Dim item As Cad.Component = _rootComponent.GetSelectedComponent(info)
                    If item IsNot Nothing Then
                        If Not SelectedComponents.Contains(item) Then
                            SelectedComponents.Add(item)
                        End If
                    End If
                Next
            End If
            If e.OldItems IsNot Nothing Then
                For Each info As Interfaces.ISelectionInfo In e.OldItems
                    Dim item As Cad.Component = _rootComponent.GetSelectedComponent(info)
                    If item IsNot Nothing Then
                        If SelectedComponents.Contains(item) Then
                            SelectedComponents.Remove(item)
                        End If
                    End If
                Next
            End If
            If _selections.Count > 0 Then
                'Set active component of part.
                Dim info As Interfaces.ISelectionInfo = _selectionProvider.Selections(0)
                Dim item As Cad.Component = _rootComponent.GetSelectedComponent(info)
            End If
        Catch ex As Exception
            Throw
        Finally
            AddHandlers()
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Registered with no default; the constructor supplies a fresh collection instance.
    ''' </summary>
    Public Shared ReadOnly SelectedComponentsProperty As DependencyProperty = _
        DependencyProperty.Register("SelectedComponents", GetType(Cw.Interfaces.SelectionCollection), GetType(DocumentManagerController), New FrameworkPropertyMetadata(Nothing))
    Public ReadOnly Property SelectedComponents() As Cw.Interfaces.SelectionCollection
        Get
            Return GetValue(SelectedComponentsProperty)
        End Get
    End Property

    Public Shared ReadOnly SelectedComponentProperty As DependencyProperty = _
        DependencyProperty.Register("SelectedComponent", GetType(Cad.Component), GetType(DocumentManagerController), New FrameworkPropertyMetadata(Nothing))
    Public Property SelectedComponent() As Cad.Component
        Get
            Return GetValue(SelectedComponentProperty)
        End Get
        Set(ByVal value As Cad.Component)
            SetValue(SelectedComponentProperty, value)
        End Set
    End Property


    ''' <summary>
    ''' When the SelectedComponents collection is replaced, the handlers are rewired: removed if
    ''' there was an old value and added if there is a new one.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        If e.Property Is SelectedComponentsProperty Then
            If e.OldValue IsNot Nothing Then
                'Part is changed.
                RemoveHandlers()
            End If
            If e.NewValue IsNot Nothing Then
                'Part is set.
                AddHandlers()
            End If
        End If
    End Sub

#Region "Command interface members"
    ''' <summary>
    ''' Starts a separate CheckChildComponentsProcessor for each selected component, in
    ''' CheckChildComponents mode. The three methods that follow differ only in the mode they set.
    ''' </summary>
    Protected Sub ExecuteCheckChildComponents(ByVal parameter As Object)
        If SelectedComponents IsNot Nothing AndAlso SelectedComponents.Count > 0 Then
            For Each component As Cad.Component In SelectedComponents
                Dim processor As New Cad.CheckChildComponentsProcessor
                processor.Mode = Cad.CheckChildComponentsProcessorMode.CheckChildComponents
                processor.Start(ResourceContainer, component)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Enabled whenever at least one component is selected; the other Can… checks below use the
    ''' same rule.
    ''' </summary>
    Protected Function CanExecuteCheckChildComponents(ByVal parameter As Object) As Boolean
        If SelectedComponents IsNot Nothing AndAlso SelectedComponents.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Protected Sub ExecuteCheckParentComponents(ByVal parameter As Object)
        If SelectedComponents IsNot Nothing AndAlso SelectedComponents.Count > 0 Then
            For Each component As Cad.Component In SelectedComponents
                Dim processor As New Cad.CheckChildComponentsProcessor
                processor.Mode = Cad.CheckChildComponentsProcessorMode.CheckParentComponents
                processor.Start(ResourceContainer, component)
            Next
        End If
    End Sub

    Protected Function CanExecuteCheckParentComponents(ByVal parameter As Object) As Boolean
        If SelectedComponents IsNot Nothing AndAlso SelectedComponents.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Protected Sub ExecuteUnCheckChildComponents(ByVal parameter As Object)
        If SelectedComponents IsNot Nothing AndAlso SelectedComponents.Count > 0 Then
            For Each component As Cad.Component In SelectedComponents
                Dim processor As New Cad.CheckChildComponentsProcessor
                processor.Mode = Cad.CheckChildComponentsProcessorMode.UnCheckChildComponents
                processor.Start(ResourceContainer, component)
            Next
        End If
    End Sub

    Protected Function CanExecuteUnCheckChildComponents(ByVal parameter As Object) As Boolean
        If SelectedComponents IsNot Nothing AndAlso SelectedComponents.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Protected Sub ExecuteUnCheckParentComponents(ByVal parameter As Object)
        If SelectedComponents IsNot Nothing AndAlso SelectedComponents.Count > 0 Then
            For Each component As Cad.Component In SelectedComponents
                Dim processor As New Cad.CheckChildComponentsProcessor
                processor.Mode = Cad.CheckChildComponentsProcessorMode.UnCheckParentComponents
                processor.Start(ResourceContainer, component)
            Next
        End If
    End Sub

    Protected Function CanExecuteUnCheckParentComponents(ByVal parameter As Object) As Boolean
        If SelectedComponents IsNot Nothing AndAlso SelectedComponents.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region

    ''' <summary>
    ''' Calls the overridable per-component hooks for every component added to or removed from the
    ''' shared root collection. Events that carry no item lists, such as a clear, call neither hook.
    ''' </summary>
    Private Sub _rootComponents_CollectionChanged(ByVal sender As System.Object, ByVal e As NotifyCollectionChangedEventArgs) Handles _rootComponents.CollectionChanged
        If e.NewItems IsNot Nothing Then
            'Add event handlers for children and grand children & add them to event managers.
            For Each c As Cad.Component In e.NewItems
                AddComponentEventHandlers(c)
            Next
        End If
        If e.OldItems IsNot Nothing Then
            For Each c As Cad.Component In e.OldItems
                RemoveComponentEventHandlers(c)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Hook for subclasses to subscribe to a root-level component's events; it does nothing here.
    ''' </summary>
    Protected Overridable Sub AddComponentEventHandlers(ByVal c As Cad.Component)

    End Sub

    ''' <summary>
    ''' Must undo whatever AddComponentEventHandlers attached; it is also called directly from
    ''' Terminate.
    ''' </summary>
    Protected Overridable Sub RemoveComponentEventHandlers(ByVal c As Cad.Component)

    End Sub

    Partial Public Class ExecuteScriptActionCommand
        Inherits Controllers.ResourceControllerCommand

        ''' <summary>
        ''' The profile definition element for this command; it is passed whole to
        ''' CreateScriptInvoker.
        ''' </summary>
        Private _scriptActionDefinitionElement As XElement

        ''' <summary>
        ''' Always reports executable; nothing here checks selection or state.
        ''' </summary>
        Protected Overrides Function VerifyCanExecute(ByVal parameter As Object) As Boolean
            Return True
        End Function

        Protected Overrides Sub DoExecute(ByVal parameter As Object)
            Dim defnsNamespace As XNamespace = XNamespace.Get("")
            Dim scriptMethodNameName As XName = defnsNamespace.GetName("ScriptMethodName")
            ' Traces the ScriptMethodName attribute. If the attribute is absent, CStr of Nothing
            ' yields Nothing and the trace shows only the prefix.
            Trace.WriteLine("Running script method " & CStr(_scriptActionDefinitionElement.Attribute(scriptMethodNameName)))
            Dim scriptInvoker As Cw.Scripting.ScriptInvoker = Controller.CreateScriptInvoker(_scriptActionDefinitionElement)
            scriptInvoker.InvokeScript()
        End Sub
    End Class

    Public Class RunComponentProcessorCommand
        Inherits Controllers.ResourceControllerCommand

        Private _processor As Cad.ComponentProcessor

        ''' <summary>
        ''' The command's name and tooltip come from the processor, so it must not be Nothing.
        ''' </summary>
        Friend Sub New(ByVal controller As Controllers.ResourceController, ByVal processor As Cad.ComponentProcessor)
            MyBase.New(controller, processor.Name, processor.ToolTip, Nothing)
            _processor = processor
        End Sub

        Protected Overrides Function VerifyCanExecute(ByVal parameter As Object) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Executes against the controller's RootComponent as it is when the command runs, so it
        ''' follows the latest active document. The controller must be a DocumentManagerController
        ''' or the cast throws.
        ''' </summary>
        Protected Overrides Sub DoExecute(ByVal parameter As Object)
            _processor.Execute(Controller.ResourceContainer, DirectCast(Controller, DocumentManagerController).RootComponent)
        End Sub

        Protected ReadOnly Property Processor() As Cad.ComponentProcessor
            Get
                Return _processor
            End Get
        End Property

    End Class
End Class
