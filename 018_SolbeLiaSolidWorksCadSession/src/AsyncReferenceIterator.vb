' Builds a tree of document references for one configuration open in SolidWorks and reads each
' node's custom properties, summary info, settings, mass properties, part number and BOM display
' state into variable dictionaries. Read queues closures onto an AsyncJobEngine. An optional pass
' resolves lightweight components first. A depth-first walk then builds the tree from the live
' component hierarchy and queues jobs that reorder children by feature order, list cut-list items
' and read properties. Property reads try the loaded model first and fall back to opening the file
' through FileSystem.Document. Results pass through shared dictionaries keyed by reference Key,
' and after the engine runs, rows are numbered and the root, update count and exceptions are
' returned.
Imports System.Threading
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Application
Imports SolbeLia.SolidWorks.Common
Imports SolbeLia.SolidWorks.FileSystem
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports Component = SolbeLia.SolidWorks.CadSession.ComponentDocumentReference
Imports DocumentReference = SolbeLia.Cad.DocumentReference

Namespace SolbeLia.SolidWorks.CadSession
    ''' <summary>
    ''' Implements IDocumentReferenceIterator for a live SolidWorks configuration. All the work
    ''' happens inside Read, whose local closures share the state declared at its start and call
    ''' each other through queued jobs.
    ''' </summary>
    Public Class AsyncReferenceIterator
        Implements IDocumentReferenceIterator

        ''' <summary>
        ''' Value type holding the five document summary fields. Because it is a Structure, a
        ''' variable declared as Nothing gets default fields (each Nothing) rather than a null
        ''' reference, so callers can assign fields without constructing it first.
        ''' </summary>
        Private Structure SummaryInfo
            ''' <summary>
            ''' Used for cut-list items, which carry no summary of their own, so WriteToDict writes
            ''' empty strings for them rather than Nothing.
            ''' </summary>
            Public Shared ReadOnly Empty As New SummaryInfo With {
                .Author = String.Empty,
                .Comments = String.Empty,
                .Keywords = String.Empty,
                .Subject = String.Empty,
                .Title = String.Empty
            }
            Public Property Title As String
            Public Property Subject As String
            Public Property Author As String
            Public Property Keywords As String
            Public Property Comments As String

            ''' <summary>
            ''' Writes each field under a name@SummaryInfo key, the same name@group form used by
            ''' parameter paths, overwriting any entries already present with those keys.
            ''' </summary>
            Public Sub WriteToDict(dict As IDictionary(Of String, Object))
                dict("Title@SummaryInfo") = Title
                dict("Subject@SummaryInfo") = Subject
                dict("Author@SummaryInfo") = Author
                dict("Keywords@SummaryInfo") = Keywords
                dict("Comments@SummaryInfo") = Comments
            End Sub
        End Structure

        ''' <summary>
        ''' The configuration whose root component Read walks; its Document must be this session's
        ''' Document type so Read can reach the native ModelDoc2.
        ''' </summary>
        Public ReadOnly Property Configuration As Configuration
        ''' <summary>
        ''' When true, online reads compute mass properties even when no Material parameter path was
        ''' requested.
        ''' </summary>
        Public Property ReadMassProperties As Boolean Implements IDocumentReferenceIterator.ReadMassProperties
        ''' <summary>
        ''' Lets regular parts, meaning neither sheet metal nor weldment, yield cut-list items when
        ''' they contain a CutListFolder feature; without it readCutListItems returns early for such
        ''' parts and adds nothing.
        ''' </summary>
        Public Property ReadSheetMetalBodyCutListItems As Boolean Implements IDocumentReferenceIterator.ReadSheetMetalBodyCutListItems
        ''' <summary>
        ''' Chooses whether lightweight components are resolved before the walk: None skips the
        ''' resolve pass, All resolves every lightweight component, PartsOnly resolves only .sldprt
        ''' ones.
        ''' </summary>
        Public Property ResolveComponents As ResolveComponentType Implements IDocumentReferenceIterator.ResolveComponents

        ''' <summary>
        ''' Friend, so only code in this assembly creates iterators; it stores the configuration in
        ''' the backing field of the ReadOnly Configuration property.
        ''' </summary>
        Friend Sub New(configuration As Configuration)
            Me._configuration = configuration
        End Sub

        ''' <summary>
        ''' parameterPaths are name@group strings that decide which settings and mass properties are
        ''' read; variableMapper turns each consolidated property dictionary into a node's
        ''' Variables; partConfigurationGrouping picks how part numbers are derived; topLevelOnly
        ''' limits descent below the root. Builds all jobs, runs the engine with cancellationToken,
        ''' then numbers rows and returns the root with its results.
        ''' </summary>
        Public Function Read(cancellationToken As CancellationToken, logger As ILogger, parameterPaths As IEnumerable(Of String), variableMapper As IDocumentReferenceIterator.VariableMapper,
                             partConfigurationGrouping As PartConfigurationGrouping, ignoreComponentDisplayStateSettings As Boolean, topLevelOnly As Boolean) As ReferenceIteratorResult Implements IDocumentReferenceIterator.Read
            ' Incremented once per updateVariablesAsync job and passed to the result.
            Dim index = 0
            ' Leaves one processor out of the worker count; e.g. 8 logical processors give Threads
            ' = 7.
            Dim engine As New AsyncJobEngine With {
                .Threads = Environment.ProcessorCount - 1
            }
            ' Mapped once from an empty dictionary and reused as the fallback Variables for any
            ' reference whose property read produced nothing, so variableMapper is not run again
            ' for each failure.
            Dim emptyVariables = variableMapper(New Dictionary(Of String, Object))
            ' Property cache keyed by reference Key. A key present with a Nothing value marks a
            ' read still in progress; a non-Nothing value is the finished variable dictionary that
            ' other references with the same key reuse.
            Dim map As New Concurrent.ConcurrentDictionary(Of String, IDictionary(Of String, Object))
            ' Shares display states between references with the same Key: the first one that has a
            ' state records it, and later ones lacking a state copy it.
            Dim componentDisplayStates As New Concurrent.ConcurrentDictionary(Of String, ComponentDisplayState)
            ' Same sharing rule as componentDisplayStates, applied to part numbers.
            Dim configPartNumbers As New Concurrent.ConcurrentDictionary(Of String, String)
            ' Throws InvalidCastException if the configuration's document is not this session's
            ' Document type.
            Dim nativeDocument = CType(Me._configuration.Document, Document).NativeDocument
            Dim nativeConfiguration = CType(nativeDocument.GetConfigurationByName(Me._configuration.Name), Global.SolidWorks.Interop.sldworks.Configuration)
            ' Root component of the requested configuration; both the optional resolve pass and
            ' the traversal start from it.
            Dim rootNative = nativeConfiguration.GetRootComponent3(True)
            ' Wraps the root with the configuration name given explicitly; child wrappers created
            ' during the walk get Nothing instead.
            Dim rootReference As New Component(rootNative, Me._configuration.Name)
            ' Starts the root as Show; the walk may overwrite it later from the root
            ' configuration's BOM option.
            rootReference.SetComponentDisplayState(ComponentDisplayState.Show)
            ' Declared as Nothing first so the closures below can refer to each other whatever
            ' order they are assigned in; all are assigned before engine.Run starts any job.
            Dim resolveMissingDocumentsAndReadReferencesAsync As Func(Of DocumentReference, Action(Of AsyncJobEngine, CancellationToken)) = Nothing
            Dim readChildrenIntoUnresolvedComponentsAsync As Func(Of Component2, Action(Of AsyncJobEngine, CancellationToken)) = Nothing
            Dim readDocumentPropertiesAsyncOnline As Func(Of DocumentReference, Action(Of AsyncJobEngine, CancellationToken)) = Nothing
            Dim readChildrenIntoUnresolvedComponentsAsyncOffline As Func(Of DocumentReference, Action(Of AsyncJobEngine, CancellationToken)) = Nothing
            Dim readDocumentPropertiesAsyncOffline As Func(Of DocumentReference, Action(Of AsyncJobEngine, CancellationToken)) = Nothing
            Dim readCutListItems As Action(Of AsyncJobEngine, DocumentReference) = Nothing
            Dim readCutListItemsAsyncOffline As Func(Of DocumentReference, Action(Of AsyncJobEngine, CancellationToken)) = Nothing
            Dim readDocumentPropertiesAsync As Func(Of IDocumentReference, Tuple(Of Object, Object), Tuple(Of Object, Object), String, SummaryInfo, IDictionary(Of String, Object), Action(Of AsyncJobEngine, CancellationToken)) = Nothing
            Dim updateVariablesAsync As Func(Of IDocumentReference, IDictionary(Of String, Object), Action(Of AsyncJobEngine, CancellationToken)) = Nothing
            Dim orderComponentsAsync As Func(Of DocumentReference, IEnumerable(Of String), Action(Of AsyncJobEngine, CancellationToken)) = Nothing
            ' Context used both to resolve missing reference paths and to open files directly when
            ' no loaded model is available.
            Dim onlineContext = Me._configuration.Document.Context.ContextService.GetContext(DocumentContextType.CadSession)
            ' Full name@group paths, checked per setting to decide which individual settings to
            ' read.
            Dim parameterPathSet = parameterPaths.ToHashSet

            ' Keeps only the second '@'-separated part of each path, e.g. "Thickness@Settings"
            ' contributes "Settings"; every path must contain '@' or the (1) index throws.
            Dim parameterPathCollection = parameterPaths.Select(Function(s) s.Split("@"c)(1)).Distinct.ToHashSet

            ' The settings readers are chosen once here: when any path is in the Settings group
            ' they read the requested settings, otherwise both return Nothing and
            ' readDocumentPropertiesAsync skips settings entirely.
            Dim readDocumentSettingsAsync As Func(Of ModelDoc2, IDictionary(Of String, Object))
            Dim readDocumentSettings As Func(Of FileSystem.Document, IDictionary(Of String, Object))
            If parameterPathCollection.Contains("Settings") Then
                readDocumentSettingsAsync = Function(doc As ModelDoc2)
                                                Dim settings As New Dictionary(Of String, Object)
                                                ' Only settings the API can read and whose
                                                ' name@Settings path was requested are converted to
                                                ' text; this online reader queries the loaded
                                                ' model's user preferences.
                                                For Each setting In SettingNames.GetCompatibleSwApiSettings()
                                                    Dim path = String.Join("@", setting.Item1, "Settings")
                                                    If parameterPathSet.Contains(path) Then
                                                        Dim value = doc.GetUserPreferenceIntegerValue(setting.Item2)
                                                        Dim text = SettingFactory.ConvertOnlineSettingValueToString(setting.Item2, value)
                                                        settings(path) = text
                                                    End If
                                                Next
                                                Return settings
                                            End Function
                readDocumentSettings = Function(doc As FileSystem.Document)
                                           Dim settings As New Dictionary(Of String, Object)
                                           ' Offline counterpart reading raw setting values from
                                           ' the file through FileSystem.Document, converted with
                                           ' the offline converter.
                                           For Each setting In SettingNames.GetCompatibleDocMgrApiSettings()
                                               Dim path = String.Join("@", setting.Item1, "Settings")
                                               If parameterPathSet.Contains(path) Then
                                                   Dim value = doc.GetRawSetting(setting.Item2)
                                                   Dim text = SettingFactory.ConvertOfflineSettingValueToString(setting.Item2, value)
                                                   settings(path) = text
                                               End If
                                           Next
                                           Return settings
                                       End Function
            Else
                readDocumentSettingsAsync = Function(doc As ModelDoc2) Nothing
                readDocumentSettings = Function(doc As FileSystem.Document) Nothing
            End If

            Dim readDocumentMassPropsAsync As Func(Of ModelDoc2, String, IMassProperties)
            ' Mass properties are computed when requested explicitly or when any Material path is
            ' requested; otherwise the reader returns Nothing and no mass properties are set by
            ' the online read.
            If Me.ReadMassProperties Or parameterPathCollection.Contains("Material") Then
                readDocumentMassPropsAsync = Function(doc As ModelDoc2, configurationName As String)
                                                 ' Activates the referenced configuration first so
                                                 ' the values come from it; this changes which
                                                 ' configuration the document shows.
                                                 If doc.ConfigurationManager.ActiveConfiguration.Name <> configurationName Then
                                                     doc.ShowConfiguration2(configurationName)
                                                 End If
                                                 ' Unit preferences are read from the document and
                                                 ' cast straight to the library's unit enums; the
                                                 ' cast keeps the integer value, so those enums must
                                                 ' share SolidWorks' numbering.
                                                 Dim lengthUnitValue = doc.GetUserPreferenceIntegerValue(swUserPreferenceIntegerValue_e.swUnitsMassPropLength)
                                                 Dim massUnitValue = doc.GetUserPreferenceIntegerValue(swUserPreferenceIntegerValue_e.swUnitsMassPropMass)
                                                 Dim volumeUnitValue = doc.GetUserPreferenceIntegerValue(swUserPreferenceIntegerValue_e.swUnitsMassPropVolume)
                                                 Dim massProperty = CType(doc.Extension.CreateMassProperty2, MassProperty2)
                                                 ' When no mass property object is returned, zero
                                                 ' mass, volume and area are reported with the
                                                 ' document's units rather than Nothing.
                                                 If massProperty Is Nothing Then
                                                     Return New MassProperties(0, 0, 0, CType(massUnitValue, MassUnit), CType(lengthUnitValue, LengthUnit), CType(volumeUnitValue, VolumeUnit))
                                                 Else
                                                     Return New MassProperties(massProperty.Mass, massProperty.Volume, massProperty.SurfaceArea, CType(massUnitValue, MassUnit), CType(lengthUnitValue, LengthUnit), CType(volumeUnitValue, VolumeUnit))
                                                 End If
                                             End Function
            Else
                readDocumentMassPropsAsync = Function(doc As ModelDoc2, configurationName As String) Nothing
            End If

            ' Returns the path as given if the file exists, else asks the online context for a
            ' replacement path, and returns Nothing if neither exists; callers either fall back to
            ' the original path or throw on Nothing.
            Dim resolveMissingPath As New Func(Of String, String)(
                Function(path)
                    If IO.File.Exists(path) Then
                        Return path
                    Else
                        path = onlineContext.ResolveMissingReferencePath(Me.Configuration.Document, path)
                        If IO.File.Exists(path) Then
                            Return path
                        Else
                            Return Nothing
                        End If
                    End If
                End Function)

            ' Follows the configuration's BOM part number source. ParentName moves to the parent
            ' configuration and loops, e.g. a derived configuration set to ParentName whose parent
            ' uses DocumentName yields the file name of pathName. If the chain runs out of
            ' parents, the result is an empty string.
            Dim getBomPartNumber = Function(c As Global.SolidWorks.Interop.sldworks.Configuration, pathName As String) As String
                                       While c IsNot Nothing
                                           Select Case CType(c.BOMPartNoSource, swBOMPartNumberSource_e)
                                               Case swBOMPartNumberSource_e.swBOMPartNumber_ConfigurationName
                                                   Return c.Name
                                               Case swBOMPartNumberSource_e.swBOMPartNumber_DocumentName
                                                   Return IO.Path.GetFileName(pathName)
                                               Case swBOMPartNumberSource_e.swBOMPartNumber_ParentName
                                                   c = c.GetParent
                                               Case swBOMPartNumberSource_e.swBOMPartNumber_UserSpecified
                                                   Return c.AlternateName
                                               Case Else
                                                   Return c.Name
                                           End Select
                                       End While
                                       Return String.Empty
                                   End Function

            ' Returns True only when the referenced configuration promotes its children in the
            ' BOM; the walk uses this under topLevelOnly to decide whether to descend into a
            ' sub-assembly. Unloaded components are answered from the file on disk.
            Dim resolveComponentDisplayState = Function(ref As Component) As Boolean
                                                   Dim doc = TryCast(ref.Component.GetModelDoc2, ModelDoc2)
                                                   If doc Is Nothing Then
                                                       Dim path = ref.ReferencedDocumentPath
                                                       path = resolveMissingPath(path)
                                                       ' resolveMissingPath returns Nothing for unresolved
                                                       ' files, and File.Exists(Nothing) is False, so this
                                                       ' throws with an empty path in the message.
                                                       If Not IO.File.Exists(path) Then
                                                           logger.LogError("File Not found: " & path)
                                                           Throw New DocumentReferenceReaderException($"File '{path}' not found")
                                                       End If
                                                       Dim displayState As ComponentDisplayState
                                                       Using sourceDoc As New FileSystem.Document(onlineContext, path)
                                                           displayState = sourceDoc.GetComponentDisplayState(ref.ReferencedConfigurationName)
                                                       End Using
                                                       Return displayState = ComponentDisplayState.Promote
                                                   Else
                                                       Return CType(doc.GetConfigurationByName(ref.ReferencedConfigurationName), Global.SolidWorks.Interop.sldworks.Configuration).ChildComponentDisplayInBOM = swChildComponentInBOMOption_e.swChildComponentsPromote
                                                   End If
                                               End Function

            ' Main traversal job. It walks from rootReference; ref is used only for the log line.
            ' For each node it adds children, sets part number and display state, queues ordering,
            ' reads properties and, for parts, cut-list items.
            resolveMissingDocumentsAndReadReferencesAsync =
                Function(ref As DocumentReference)
                    Return Sub(e As AsyncJobEngine, token As CancellationToken)
                               Try
                                   logger.LogVerbose("Reading component {0}", ref.Key)
                                   ' An explicit stack gives a depth-first walk; pop order does
                                   ' not decide child order, which orderComponentsAsync later sets
                                   ' through Index.
                                   Dim stack As New Stack(Of DocumentReference)
                                   stack.Push(rootReference)
                                   Dim isRoot = True
                                   While stack.Count <> 0
                                       Dim current = CType(stack.Pop, Component)
                                       Dim readChildren = True
                                       ' Under topLevelOnly, only the root always descends. A
                                       ' sub-assembly descends only when display settings are
                                       ' honoured and its BOM option promotes children, so
                                       ' promoted children are listed; parts, and every node when
                                       ' settings are ignored, stop at the first level.
                                       If Not isRoot AndAlso topLevelOnly Then
                                           If Not ignoreComponentDisplayStateSettings Then
                                               If current.IsAssembly Then
                                                   readChildren = resolveComponentDisplayState(current)
                                               Else
                                                   readChildren = False
                                               End If
                                           Else
                                               readChildren = False
                                           End If
                                       End If
                                       If readChildren Then
                                           Dim children = CType(current.Component.GetChildren, Array)
                                           If children IsNot Nothing Then
                                               For Each child In children.Cast(Of Component2)
                                                   ' Suppressed components are left out of the tree
                                                   ' entirely.
                                                   If child.GetSuppression2 <> swComponentSuppressionState_e.swComponentSuppressed Then
                                                       Dim childReference As New Component(child, Nothing)
                                                       ' For an unloaded child, the file is located and
                                                       ' opened directly only to set its weldment and
                                                       ' sheet-metal flags; a missing file aborts this
                                                       ' whole traversal job.
                                                       If child.GetModelDoc2 Is Nothing Then
                                                           Dim path = childReference.ReferencedDocumentPath
                                                           path = resolveMissingPath(path)
                                                           If Not IO.File.Exists(path) Then
                                                               logger.LogError("File not found: " & path)
                                                               Throw New DocumentReferenceReaderException($"File '{path}' not found")
                                                           End If
                                                           Using sourceDoc As New FileSystem.Document(onlineContext, path)
                                                               childReference.UpdateClassificationBitmask(sourceDoc.IsWeldment, sourceDoc.IsSheetMetal)
                                                           End Using
                                                       End If
                                                       ' Added and pushed in API order; each child's own
                                                       ' children are read when it is popped.
                                                       current.AddChild(childReference)
                                                       stack.Push(childReference)
                                                   End If
                                               Next
                                           End If
                                       End If
                                       ' Without a loaded model, child order is read from the file
                                       ' in a separate job; part number and display state are then
                                       ' set by the offline property read.
                                       Dim doc = CType(current.Component.GetModelDoc2, ModelDoc2)
                                       If doc Is Nothing Then
                                           logger.LogVerbose("Reading component order of {0} in offline", current.Key)
                                           e.JobQueue.Enqueue(New AsyncJobEngine.CallbackJob(readChildrenIntoUnresolvedComponentsAsyncOffline(current), False))
                                       Else
                                           Dim componentConfiguration = CType(doc.GetConfigurationByName(current.ReferencedConfigurationName), Global.SolidWorks.Interop.sldworks.Configuration)
                                           ' Part number source: the file name, the configuration
                                           ' name, or the BOM part number chain; e.g.
                                           ' Bracket.SLDPRT in configuration Long gives
                                           ' "Bracket.SLDPRT", "Long", or whatever the
                                           ' configuration's BOM setting yields.
                                           Select Case partConfigurationGrouping
                                               Case PartConfigurationGrouping.GroupByDocumentName
                                                   Dim partNumber = IO.Path.GetFileName(current.ReferencedDocumentPath)
                                                   current.SetPartNumber(partNumber)
                                               Case PartConfigurationGrouping.GroupByConfigurationName
                                                   current.SetPartNumber(current.ReferencedConfigurationName)
                                               Case PartConfigurationGrouping.GroupByPartNumber
                                                   Dim partNumber = getBomPartNumber(componentConfiguration, doc.GetPathName)
                                                   current.SetPartNumber(partNumber)
                                           End Select
                                           ' Maps the configuration's child-component BOM option
                                           ' onto Show, Hide or Promote, keeping Show for any
                                           ' other option. Skipped entirely when display settings
                                           ' are ignored, leaving any earlier state.
                                           If componentConfiguration IsNot Nothing AndAlso Not ignoreComponentDisplayStateSettings Then
                                               Dim displayState = ComponentDisplayState.Show
                                               Select Case CType(componentConfiguration.ChildComponentDisplayInBOM, swChildComponentInBOMOption_e)
                                                   Case swChildComponentInBOMOption_e.swChildComponentsDisplay
                                                       displayState = ComponentDisplayState.Show
                                                   Case swChildComponentInBOMOption_e.swChildComponentsHide
                                                       displayState = ComponentDisplayState.Hide
                                                   Case swChildComponentInBOMOption_e.swChildComponentsPromote
                                                       displayState = ComponentDisplayState.Promote
                                               End Select
                                               current.SetComponentDisplayState(displayState)
                                           End If
                                           Try
                                               ' Feature order is only needed to order children, so
                                               ' leaf nodes skip it.
                                               If current.Children.Count > 0 Then
                                                   Dim features = doc.FeatureManager.GetFeatures(True)
                                                   ' GetFeatures can return Nothing. The code retries
                                                   ' after showing the referenced configuration, then
                                                   ' after cycling through every configuration and
                                                   ' returning to the referenced one. Each retry
                                                   ' changes the document's active configuration.
                                                   If features Is Nothing Then
                                                       Dim referencedConfigurationName = componentConfiguration.Name
                                                       Dim activeConfiguration = CType(doc.GetActiveConfiguration, Global.SolidWorks.Interop.sldworks.Configuration)
                                                       doc.ShowConfiguration2(referencedConfigurationName)
                                                       features = doc.FeatureManager.GetFeatures(True)
                                                       If features Is Nothing Then
                                                           Trace.TraceInformation("Features was still null. Activate each config and try again...")
                                                           Dim configurationNames = CType(doc.GetConfigurationNames, String())
                                                           For Each configName In configurationNames
                                                               Trace.TraceInformation("Activate configuration '{0}'", configName)
                                                               doc.ShowConfiguration2(configName)
                                                               doc.FeatureManager.GetFeatures(True)
                                                           Next
                                                           Trace.TraceInformation("Activate referenced configuration '{0}'", referencedConfigurationName)
                                                           doc.ShowConfiguration2(referencedConfigurationName)
                                                           features = doc.FeatureManager.GetFeatures(True)
                                                           If features IsNot Nothing Then
                                                               Trace.TraceInformation("Successfully got featuresobject")
                                                           End If
                                                       End If
                                                   End If
                                                   ' Feature names feed a separate ordering job; a
                                                   ' Nothing result after all retries aborts the
                                                   ' traversal job with an exception.
                                                   If features IsNot Nothing Then
                                                       Dim featureArray = TryCast(features, Array)
                                                       If featureArray IsNot Nothing Then
                                                           Dim featureNames = featureArray.Cast(Of Global.SolidWorks.Interop.sldworks.Feature).Select(Function(f) f.Name).ToList
                                                           If featureNames.Count > 0 Then
                                                               e.JobQueue.Enqueue(New AsyncJobEngine.CallbackJob(orderComponentsAsync(current, featureNames), False))
                                                           End If
                                                       Else
                                                           logger.LogError("Could not convert features as an array from document: {0}", doc.GetPathName)
                                                       End If
                                                   Else
                                                       Dim message = String.Format("Could not read top level features (GetFeatures) from document: {0}", doc.GetPathName)
                                                       logger.LogError(message)
                                                       Throw New DocumentReferenceReaderException(message)
                                                   End If
                                               End If
                                           Catch ex As Exception
                                               ' Any failure while preparing the order is logged
                                               ' and rethrown, ending this traversal job.
                                               logger.LogError("Failed to read child feature order...")
                                               logger.LogError(ex.ToString)
                                               Throw
                                           End Try
                                       End If
                                       ' Invoked directly within this job rather than queued; the
                                       ' online read queues its own follow-up jobs.
                                       readDocumentPropertiesAsyncOnline(current).Invoke(e, token)
                                       ' Cut-list items are read only for parts, and under
                                       ' topLevelOnly only when the root itself is a part.
                                       If current.ReferencedDocumentPath.ToLower.EndsWith(".sldprt") Then
                                           If topLevelOnly Then
                                               If isRoot Then
                                                   logger.LogVerbose("Reading features of {0}", current.Key)
                                                   readCutListItems(e, current)
                                               End If
                                           Else
                                               logger.LogVerbose("Reading features of {0}", current.Key)
                                               readCutListItems(e, current)
                                           End If
                                       End If
                                       ' Cleared after the first node so every later pop is
                                       ' treated as a child.
                                       isRoot = False
                                   End While
                               Catch ex As Exception
                                   logger.LogError(ex.ToString)
                                   Throw
                               End Try
                           End Sub
                End Function

            ' Reorders a node's children to match the given name order, feature names online or
            ' component names offline. Example: children A, B, C with names [X, C, A] give C at
            ' Index 0, A at 1, then unmatched B at 2.
            orderComponentsAsync =
                Function(ref As DocumentReference, featureNames As IEnumerable(Of String))
                    Return Sub(e As AsyncJobEngine, token As CancellationToken)
                               Try
                                   logger.LogVerbose("Ordering components of {0}, {1} children", ref.Key, ref.Children.Count)
                                   Dim remaining = ref.Children.ToList
                                   Dim childCount = ref.Children.Count
                                   ' ToDictionary throws when two children share a Name; that
                                   ' exception is logged and rethrown before ClearChildren runs,
                                   ' so the children are left as they were.
                                   Dim childrenByName = ref.Children.ToDictionary(Function(r) r.Name)
                                   ' Where is lazy and checks childrenByName as the loop below
                                   ' removes entries, so a name repeated in featureNames places
                                   ' its child only once.
                                   Dim filteredNames = featureNames.Where(AddressOf childrenByName.ContainsKey)
                                   Dim componentNames = ref.Children.Select(Function(c) c.Name).ToArray
                                   ' Children are re-added from scratch so the node's list order
                                   ' matches the Index values assigned below.
                                   ref.ClearChildren()
                                   Dim position = 0
                                   For Each name In filteredNames
                                       If childrenByName.ContainsKey(name) Then
                                           Dim child = childrenByName(name)
                                           remaining.Remove(child)
                                           child.Index = position
                                           childrenByName.Remove(name)
                                           ref.AddChild(child)
                                           position += 1
                                       End If
                                   Next
                                   ' Children whose names were not matched keep their original
                                   ' relative order after the matched ones.
                                   For Each child In remaining
                                       child.Index = position
                                       ref.AddChild(child)
                                       position += 1
                                   Next
                                   Dim newCount = ref.Children.Count
                                   ' Only logs; a changed count would mean a child was lost or
                                   ' added twice during reordering.
                                   If newCount <> childCount Then
                                       logger.LogError("Error: Component {0} child count changed during ordering: {1} -> {2} children", ref.Key, childCount, newCount)
                                       logger.LogError("{0} Feature names: {1}", ref.Key, String.Join(", ", featureNames))
                                       logger.LogError("{0} Filtered names: {1}", ref.Key, String.Join(", ", filteredNames))
                                       logger.LogError("{0} Component names: {1}", ref.Key, String.Join(", ", componentNames))
                                   End If
                               Catch ex As Exception
                                   logger.LogError(ex.ToString)
                                   Throw
                               End Try
                           End Sub
                End Function

            ' Adds cut-list item children to a part reference and queues a property read for each.
            ' The traversal calls it directly; when no loaded part is available it falls back to
            ' an offline job.
            readCutListItems =
                Sub(e As AsyncJobEngine, ref As DocumentReference)
                    ' Starts at 0 on each call and numbers items across all cut-list entries of
                    ' this part.
                    Dim cutListIndex As Integer
                    Try
                        logger.LogVerbose("Reading online features of {0}", ref.Key)
                        Dim doc As ModelDoc2
                        ' The root uses the configuration's own document; other references go
                        ' through their component.
                        If ref Is rootReference Then
                            doc = nativeDocument
                        Else
                            Dim comp = CType(ref, Component).Component
                            ' In PartsOnly mode a lightweight part is resolved first so its model
                            ' can be read; All mode handles this in the resolve pass that runs
                            ' before the walk.
                            If Me.ResolveComponents = ResolveComponentType.PartsOnly And ref.ReferencedDocumentPath.EndsWith(".sldprt", StringComparison.InvariantCultureIgnoreCase) Then
                                Dim suppressionState = CType(comp.GetSuppression2, swComponentSuppressionState_e)
                                If suppressionState = swComponentSuppressionState_e.swComponentLightweight OrElse suppressionState = swComponentSuppressionState_e.swComponentFullyLightweight Then
                                    logger.LogInformation("Resolving component {0}", comp.Name2)
                                    comp.SetSuppression2(swComponentSuppressionState_e.swComponentResolved)
                                End If
                            End If
                            doc = CType(comp.GetModelDoc2, ModelDoc2)
                        End If
                        ' Falls back to open documents, matched by file name only.
                        If doc Is Nothing Then
                            doc = CType(Me.Configuration.Document.Context, DocumentContext).SolidWorks.GetOpenDocument(IO.Path.GetFileName(ref.ReferencedDocumentPath))
                        End If
                        If doc Is Nothing Then
                            ' document is closed, read features offline
                            logger.LogVerbose("Reading faatures of {0} offline ", ref.Key)
                            e.JobQueue.Enqueue(New AsyncJobEngine.CallbackJob(readCutListItemsAsyncOffline(ref), False))
                            Return
                        End If

                        ' Activates the referenced configuration so features and bodies reflect
                        ' it.
                        Dim configName = ref.ReferencedConfigurationName
                        If CType(doc.GetActiveConfiguration, Global.SolidWorks.Interop.sldworks.Configuration).Name <> configName Then
                            doc.ShowConfiguration2(configName)
                        End If

                        Dim features As Array = Nothing
                        ' Neither sheet metal (no bend state) nor a weldment: continue only if
                        ' ReadSheetMetalBodyCutListItems is set and the part has a CutListFolder
                        ' feature; the features fetched here are reused below.
                        If doc.GetBendState = swBendState_e.swBendStateNone AndAlso Not CType(doc, PartDoc).IsWeldment Then
                            ' The part is not sheet metal. If we cannot resolve any CutListFolder then bail on this import
                            If Me.ReadSheetMetalBodyCutListItems Then
                                features = CType(doc.FeatureManager.GetFeatures(False), Array)
                                Dim featureList As New List(Of Global.SolidWorks.Interop.sldworks.Feature)(features.Cast(Of Global.SolidWorks.Interop.sldworks.Feature))
                                If featureList.Select(Function(f) f.GetTypeName).Contains("CutListFolder") Then
                                    ' Good continue
                                Else
                                    ' Bail out of this method
                                    Return
                                End If
                            Else
                                Return
                            End If
                        End If
                        If features Is Nothing Then
                            features = CType(doc.FeatureManager.GetFeatures(False), Array)
                        End If

                        ' Only the first CutListItems-type feature is searched; its sub-features
                        ' are the cut-list entries.
                        Dim firstSheetMetalFeature = features.Cast(Of Global.SolidWorks.Interop.sldworks.Feature).Where(
                                    Function(f)
                                        Return FeatureTypeConverter.GetFeatureType(f.GetTypeName2) = FeatureType.CutListItems
                                    End Function).FirstOrDefault()

                        Dim cutListItems As New List(Of Global.SolidWorks.Interop.sldworks.Feature)
                        If firstSheetMetalFeature IsNot Nothing Then
                            Dim subFeature = TryCast(firstSheetMetalFeature.GetFirstSubFeature, Global.SolidWorks.Interop.sldworks.Feature)
                            While subFeature IsNot Nothing
                                ' Keeps cut-list entries that contain at least one body; empty
                                ' folders yield no children.
                                If FeatureTypeConverter.GetFeatureType(subFeature.GetTypeName2) = FeatureType.CutListItem Then
                                    Dim folder = CType(subFeature.GetSpecificFeature2, BodyFolder)
                                    If folder.GetBodyCount > 0 Then
                                        cutListItems.Add(subFeature)
                                    End If
                                End If
                                subFeature = TryCast(subFeature.GetNextSubFeature, Global.SolidWorks.Interop.sldworks.Feature)
                            End While
                        End If

                        For Each cutListItem In cutListItems
                            ' Checks the token passed to Read between entries; on cancellation the
                            ' remaining entries are not added, while those already added stay.
                            If cancellationToken.IsCancellationRequested Then
                                Return
                            End If
                            ' Properties are read once per cut-list entry and shared by every body
                            ' reference created from it.
                            Dim rawprops = Me.GetRawProps(cutListItem.CustomPropertyManager)

                            Dim folder = CType(cutListItem.GetSpecificFeature2, BodyFolder)
                            ' Material is taken from the first body in the folder and applied to
                            ' every reference created from it.
                            Dim body = CType(folder.GetBodies(), Array).Cast(Of Body2).First
                            Dim sheetMetalMaterialPath = String.Empty
                            Dim sheetMetalMaterial = body.GetMaterialPropertyName(configName, sheetMetalMaterialPath)

                            ' One reference per body, numbered 1..count within the folder, while
                            ' Index runs across the whole part; e.g. entries with 2 and 3 bodies
                            ' give Index values 0 to 4.
                            For i = 1 To folder.GetBodyCount
                                Dim itemReference As New CutListItemReference(cutListItem, ref.ReferencedDocumentPath, configName, i)
                                itemReference.Index = cutListIndex
                                cutListIndex += 1
                                ref.AddChild(itemReference)
                                ' Item reads have no configuration-level properties and empty
                                ' summary fields, so the entry's own property tuple alone supplies
                                ' the custom properties.
                                e.JobQueue.Enqueue(New AsyncJobEngine.CallbackJob(readDocumentPropertiesAsync(itemReference, rawprops, Nothing, sheetMetalMaterial, SummaryInfo.Empty, Nothing), False))
                            Next
                        Next
                    Catch ex As Exception
                        logger.LogError(ex.ToString)
                        Throw
                    End Try
                End Sub

            ' Offline counterpart for parts with no loaded model: reads cut-list items from the
            ' file and queues a property read for each, with an empty material.
            readCutListItemsAsyncOffline =
                Function(ref As DocumentReference)
                    Return Sub(e As AsyncJobEngine, token As CancellationToken)
                               logger.LogVerbose("Reading offline features of {0}", ref.Key)
                               Try
                                   ' Falls back to the original path when resolution returns
                                   ' Nothing; the existence check then throws for that path.
                                   Dim path = If(resolveMissingPath(ref.ReferencedDocumentPath), ref.ReferencedDocumentPath)
                                   If Not IO.File.Exists(path) Then
                                       logger.LogError("File not found: " & path)
                                       Throw New DocumentReferenceReaderException($"File '{path}' not found")
                                   End If
                                   Using doc As New FileSystem.Document(onlineContext, path)
                                       Dim cutListItemReferences = doc.GetCutListItems(ref.ReferencedConfigurationName)
                                       For Each cli In cutListItemReferences.Cast(Of FileSystem.CutListItemReference)
                                           logger.LogVerbose("Found cut-list item {0} in {1}", cli.Key, ref.Key)
                                           ref.AddChild(cli)
                                           Dim material = String.Empty
                                           Dim rawprops = cli.RawProps
                                           e.JobQueue.Enqueue(New AsyncJobEngine.CallbackJob(readDocumentPropertiesAsync(cli, rawprops, Nothing, material, SummaryInfo.Empty, Nothing), False))
                                       Next
                                       logger.LogVerbose("{0} has {1} children", ref.Key, ref.Children.Count)
                                   End Using
                               Catch ex As Exception
                                   logger.LogError(ex.ToString)
                                   Throw
                               End Try
                           End Sub
                End Function

            ' Offline source of child order: component names read from the file feed the same
            ' ordering job as online feature names.
            readChildrenIntoUnresolvedComponentsAsyncOffline =
                Function(ref As DocumentReference)
                    Return Sub(e As AsyncJobEngine, token As CancellationToken)
                               logger.LogVerbose("Reading offline component order of {0}", ref.Key)
                               Try
                                   Dim path = If(resolveMissingPath(ref.ReferencedDocumentPath), ref.ReferencedDocumentPath)
                                   If Not IO.File.Exists(path) Then
                                       logger.LogError("File not found: " & path)
                                       Throw New DocumentReferenceReaderException($"File '{path}' not found")
                                   End If
                                   Using doc As New FileSystem.Document(onlineContext, path)
                                       Dim childNames As String() = doc.ReadComponentNames.ToArray
                                       ' With no names, no ordering job is queued and the children
                                       ' keep their existing Index values.
                                       If childNames.Count > 0 Then
                                           e.JobQueue.Enqueue(New AsyncJobEngine.CallbackJob(orderComponentsAsync(ref, childNames), False))
                                       End If
                                   End Using
                               Catch ex As Exception
                                   logger.LogError(ex.ToString)
                                   Throw
                               End Try
                           End Sub
                End Function

            ' Reads properties, mass properties, part number, display state and summary from the
            ' file. The Finally block always queues the consolidation job, so even after a failure
            ' the chain reaches updateVariablesAsync.
            readDocumentPropertiesAsyncOffline =
                Function(ref As DocumentReference)
                    Return Sub(e As AsyncJobEngine, token As CancellationToken)
                               ' Left Nothing if the read fails; readDocumentPropertiesAsync then
                               ' throws on the missing model properties, and its own Finally
                               ' queues an update with Nothing, which falls back to cached or
                               ' empty variables.
                               Dim modelProps As Tuple(Of Object, Object) = Nothing
                               Dim configProps As Tuple(Of Object, Object) = Nothing
                               ' Offline reads set no material, so Material@Material is written as
                               ' an empty string.
                               Dim material As String = String.Empty
                               Dim summary As SummaryInfo = Nothing
                               Dim settings As IDictionary(Of String, Object) = Nothing
                               logger.LogVerbose("Reading offline properties of {0}", ref.Key)
                               Try
                                   Dim path = If(resolveMissingPath(ref.ReferencedDocumentPath), ref.ReferencedDocumentPath)
                                   If Not IO.File.Exists(path) Then
                                       logger.LogError("File not found: " & path)
                                       Throw New DocumentReferenceReaderException($"File '{path}' not found")
                                   End If
                                   Using doc As New FileSystem.Document(onlineContext, path)
                                       settings = readDocumentSettings(doc)
                                       ' An empty configuration name reads document-level
                                       ' properties; the second call reads the referenced
                                       ' configuration's own set, which later overrides same-named
                                       ' document properties.
                                       modelProps = doc.GetRawProperties(String.Empty)
                                       configProps = doc.GetRawProperties(ref.ReferencedConfigurationName)
                                       Dim massProps = doc.GetMassProperties(ref.ReferencedConfigurationName)
                                       If massProps IsNot Nothing Then
                                           ' Casts to Component, so this job expects a component
                                           ' reference; it is only queued for traversal nodes.
                                           CType(ref, Component).SetMassProperties(massProps)
                                       End If
                                       Select Case partConfigurationGrouping
                                           Case PartConfigurationGrouping.GroupByDocumentName
                                               Dim partNumber = IO.Path.GetFileName(ref.ReferencedDocumentPath)
                                               CType(ref, Component).SetPartNumber(partNumber)
                                           Case PartConfigurationGrouping.GroupByConfigurationName
                                               CType(ref, Component).SetPartNumber(ref.ReferencedConfigurationName)
                                           Case PartConfigurationGrouping.GroupByPartNumber
                                               Dim partNumber = doc.GetPartNo(ref.ReferencedConfigurationName)
                                               CType(ref, Component).SetPartNumber(partNumber)
                                       End Select

                                       ' The display state from the file is applied only when
                                       ' display settings are honoured.
                                       If Not ignoreComponentDisplayStateSettings Then
                                           Dim displayState = doc.GetComponentDisplayState(ref.ReferencedConfigurationName)
                                           CType(ref, Component).SetComponentDisplayState(displayState)
                                       End If

                                       summary.Title = doc.Title
                                       summary.Subject = doc.Subject
                                       summary.Author = doc.Author
                                       summary.Keywords = doc.Keywords
                                       summary.Comments = doc.Comments
                                   End Using
                               Catch ex As Exception
                                   logger.LogError(ex.ToString)
                                   Throw
                               Finally
                                   e.JobQueue.Enqueue(New AsyncJobEngine.CallbackJob(readDocumentPropertiesAsync(ref, modelProps, configProps, material, summary, settings), False))
                               End Try
                           End Sub
                End Function

            ' Online property read with a per-key cache. Absent key: the job claims it by storing
            ' Nothing and reads. Present with Nothing: another job is still reading, so this one
            ' re-queues itself and tries later. Present with a value: the cached variables are
            ' applied through updateVariablesAsync without reading again.
            readDocumentPropertiesAsyncOnline =
                Function(ref As DocumentReference)
                    Return _
                        Sub(e As AsyncJobEngine, token As CancellationToken)
                            If map.ContainsKey(ref.Key) Then
                                Dim value = map.Item(ref.Key)
                                If value Is Nothing Then
                                    e.JobQueue.Enqueue(New AsyncJobEngine.CallbackJob(readDocumentPropertiesAsyncOnline(ref), True))
                                    Return
                                End If
                                logger.LogVerbose("Using cached properties for " & ref.Key)
                                e.JobQueue.Enqueue(New AsyncJobEngine.CallbackJob(updateVariablesAsync(ref, value), True))
                                Return
                            End If
                            ' Claim marker; updateVariablesAsync replaces it with the finished
                            ' variables, at which point waiting jobs stop re-queuing.
                            map.Item(ref.Key) = Nothing

                            Dim modelProps As Tuple(Of Object, Object) = Nothing
                            Dim configProps As Tuple(Of Object, Object) = Nothing
                            Dim settings As IDictionary(Of String, Object) = Nothing
                            Try
                                logger.LogVerbose("Reading online properties of " & ref.Key)
                                Dim doc As ModelDoc2
                                If ref Is rootReference Then
                                    doc = nativeDocument
                                Else
                                    doc = CType(CType(ref, Component).Component.GetModelDoc2, ModelDoc2)
                                End If
                                If doc Is Nothing Then
                                    doc = CType(Me.Configuration.Document.Context, DocumentContext).SolidWorks.GetOpenDocument(IO.Path.GetFileName(ref.ReferencedDocumentPath))
                                End If
                                ' No loaded or open model: the reference goes to the offline
                                ' reader, which queues its own consolidation.
                                If doc Is Nothing Then
                                    ' document is closed, read properties offline
                                    e.JobQueue.Enqueue(New AsyncJobEngine.CallbackJob(readDocumentPropertiesAsyncOffline(ref), False))
                                    Return
                                End If
                                settings = readDocumentSettingsAsync(doc)
                                Dim massProps = readDocumentMassPropsAsync(doc, ref.ReferencedConfigurationName)
                                If massProps IsNot Nothing Then
                                    CType(ref, Component).SetMassProperties(massProps)
                                End If
                                ' An empty string selects document-level properties; the second
                                ' manager is the referenced configuration's.
                                Dim customPropMgr = doc.Extension.CustomPropertyManager(String.Empty)
                                modelProps = GetRawProps(customPropMgr)
                                customPropMgr = doc.Extension.CustomPropertyManager(ref.ReferencedConfigurationName)
                                configProps = GetRawProps(customPropMgr)
                                Dim material = String.Empty
                                Dim summary As SummaryInfo = Nothing
                                ' Material is read only for parts; assemblies keep an empty
                                ' material.
                                If ref.ReferencedDocumentPath.EndsWith(".SLDPRT", StringComparison.OrdinalIgnoreCase) Then
                                    Dim configs = String.Empty
                                    material = CType(doc, PartDoc).GetMaterialPropertyName2(ref.ReferencedConfigurationName, configs)
                                End If
                                ' Summary info is read from the loaded document; these fields
                                ' become name@SummaryInfo entries during consolidation.
                                summary.Title = doc.SummaryInfo(swSummInfoField_e.swSumInfoTitle)
                                summary.Author = doc.SummaryInfo(swSummInfoField_e.swSumInfoAuthor)
                                summary.Keywords = doc.SummaryInfo(swSummInfoField_e.swSumInfoKeywords)
                                summary.Comments = doc.SummaryInfo(swSummInfoField_e.swSumInfoComment)
                                summary.Subject = doc.SummaryInfo(swSummInfoField_e.swSumInfoSubject)
                                e.JobQueue.Enqueue(New AsyncJobEngine.CallbackJob(readDocumentPropertiesAsync(ref, modelProps, configProps, material, summary, settings), False))
                            Catch ex As Exception
                                logger.LogVerbose(ex.ToString)
                                Throw
                            End Try
                        End Sub
                End Function

            ' Consolidation job: merges the gathered pieces into one dictionary and runs
            ' variableMapper on it. Its Finally always queues updateVariablesAsync, passing
            ' Nothing when anything failed.
            readDocumentPropertiesAsync =
                Function(ref As IDocumentReference, modelProps As Tuple(Of Object, Object), configProps As Tuple(Of Object, Object), material As String, summary As SummaryInfo, settings As IDictionary(Of String, Object))
                    Dim suffix As String = "@CustomProperties"
                    Return Sub(e As AsyncJobEngine, token As CancellationToken)
                               Dim variables As IDictionary(Of String, Object) = Nothing
                               Try
                                   Dim props As Dictionary(Of String, Object)
                                   ' Model properties are required; Nothing here means the earlier
                                   ' read failed, and throwing sends the reference down the
                                   ' fallback-variables path.
                                   If modelProps Is Nothing Then
                                       Throw New Exception("Not properties To process")
                                   End If
                                   logger.LogVerbose("Consolidating props for " & ref.Key)

                                   ' Keys become name@CustomProperties and are matched
                                   ' case-insensitively; Zip stops at the shorter of the name and
                                   ' value arrays.
                                   Dim keys = CType(modelProps.Item1, Array).Cast(Of String).Select(Function(s) s & suffix)
                                   Dim values = CType(modelProps.Item2, Array).Cast(Of String)
                                   Dim comparer As IEqualityComparer(Of String) = StringComparer.InvariantCultureIgnoreCase
                                   props = keys.Zip(values,
                                                    Function(key, value) New KeyValuePair(Of String, Object)(key, value)).ToDictionary(
                                                        Function(kvp) kvp.Key,
                                                        Function(kvp) kvp.Value, comparer)

                                   ' Configuration properties override document ones with the same
                                   ' name in any casing, e.g. document "Description"="Bracket" and
                                   ' configuration "description"="Bracket-L" leave
                                   ' "Description@CustomProperties"="Bracket-L", the key keeping
                                   ' its first casing.
                                   If configProps IsNot Nothing Then
                                       keys = CType(configProps.Item1, Array).Cast(Of String).Select(Function(s) s & suffix)
                                       values = CType(configProps.Item2, Array).Cast(Of String)
                                       keys.Zip(values,
                                                Function(key, value) New KeyValuePair(Of String, String)(key, value)).ToDictionary(
                                                    Function(kvp) kvp.Key,
                                                    Function(kvp) kvp.Value, comparer).ToList.ForEach(Sub(x) props(x.Key) = x.Value)
                                   End If

                                   ' Always written, so the key exists even when the material is
                                   ' empty; later settings or mass property keys with the same
                                   ' name would overwrite it.
                                   props("Material@Material") = material

                                   summary.WriteToDict(props)

                                   ' Settings are added only when Settings paths were requested,
                                   ' and they overwrite same-named keys.
                                   If settings IsNot Nothing Then
                                       settings.ToList.ForEach(Sub(x) props(x.Key) = x.Value)
                                   End If

                                   ' Add mass properties
                                   Dim massProps = ref.MassProperties
                                   ' Mass properties come from the reference itself, set earlier
                                   ' by the online or offline read.
                                   If massProps IsNot Nothing Then
                                       massProps.WriteToDict(props)
                                   End If
                                   variables = variableMapper(props)
                               Catch ex As Exception
                                   logger.LogVerbose(ex.ToString)
                                   Throw
                               Finally
                                   e.JobQueue.Enqueue(New AsyncJobEngine.CallbackJob(updateVariablesAsync(ref, variables), True))
                               End Try
                           End Sub
                End Function

            ' Final step for each reference: stores its variables in the cache, shares part number
            ' and display state between references with the same key, assigns Variables and
            ' derives a BOM quantity.
            updateVariablesAsync =
                Function(ref As IDocumentReference, variables As IDictionary(Of String, Object))
                    Return Sub(e As AsyncJobEngine, token As CancellationToken)
                               Try
                                   logger.LogVerbose("Updating " & ref.Key)
                                   ' Counts every update, cache reuse included, so the total can
                                   ' exceed the number of distinct documents.
                                   index += 1
                                   ' A failed or empty read takes the cached value for the key if
                                   ' one exists, else the shared empty variables.
                                   If variables Is Nothing Then
                                       logger.LogVerbose("variables == null")
                                       If map.ContainsKey(ref.Key) Then
                                           variables = map(ref.Key)
                                       End If
                                       If variables Is Nothing Then
                                           variables = emptyVariables
                                       End If
                                   End If
                                   ' Replacing the in-progress Nothing marker here lets waiting
                                   ' online reads use the cache.
                                   map(ref.Key) = variables
                                   ' The first reference with a part number records it for its
                                   ' key; later ones without one copy it, and only Component
                                   ' references are updated this way.
                                   If ref.PartNumber Is Nothing Then
                                       If configPartNumbers.ContainsKey(ref.Key) AndAlso TypeOf ref Is Component Then
                                           Dim partNumber = configPartNumbers(ref.Key)
                                           CType(ref, Component).SetPartNumber(partNumber)
                                       End If
                                   Else
                                       configPartNumbers(ref.Key) = ref.PartNumber
                                   End If
                                   ' Same sharing rule for the display state.
                                   If ref.ComponentDisplayState.HasValue Then
                                       componentDisplayStates(ref.Key) = ref.ComponentDisplayState.Value
                                   ElseIf componentDisplayStates.ContainsKey(ref.Key) AndAlso TypeOf ref Is Component Then
                                       Dim displayState = componentDisplayStates(ref.Key)
                                       CType(ref, Component).SetComponentDisplayState(displayState)
                                   End If
                                   ref.Variables = variables
                                   ' The cache entries above use the key as it stood before
                                   ' UpdateKey runs.
                                   If TypeOf ref Is Component Then
                                       CType(ref, Component).UpdateKey()
                                   End If

                                   ' UNIT_OF_MEASURE names another custom property that holds the
                                   ' quantity; e.g. UNIT_OF_MEASURE="Length" with Length="1200"
                                   ' sets a BOM quantity of 1200 with unit "Length". Values that
                                   ' fail Double.TryParse under the current culture are ignored.
                                   If ref.Variables.ContainsKey("UNIT_OF_MEASURE@CustomProperties") Then
                                       Dim bomQuantityUnitObj As Object = ref.Variables.Item("UNIT_OF_MEASURE@CustomProperties")
                                       If bomQuantityUnitObj IsNot Nothing Then
                                           Dim bomQuantityUnit As String = bomQuantityUnitObj.ToString
                                           Dim bomQuantityPropKey As String = bomQuantityUnitObj.ToString & "@CustomProperties"
                                           If ref.Variables.ContainsKey(bomQuantityPropKey) Then
                                               Dim bomQuantityValue As Object = ref.Variables.Item(bomQuantityPropKey)
                                               If bomQuantityValue IsNot Nothing Then
                                                   Dim bomQuantityDbl As Double = 0.0
                                                   If Double.TryParse(bomQuantityValue.ToString, bomQuantityDbl) Then
                                                       If TypeOf (ref) Is Component Then
                                                           CType(ref, Component).SetBomQuantity(True, bomQuantityDbl, bomQuantityUnit)
                                                       ElseIf TypeOf (ref) Is CutListItemReference Then
                                                           CType(ref, CutListItemReference).SetBomQuantity(True, bomQuantityDbl, bomQuantityUnit)
                                                       End If
                                                   End If
                                               End If
                                           End If
                                       End If
                                   End If

                               Catch ex As Exception
                                   logger.LogError(ex.ToString)
                                   Throw
                               End Try
                           End Sub
                End Function

            ' Declared first so the lambda can call itself recursively.
            Dim readChildrenIntoUnresolvedComponents As Action(Of Component2) = Nothing
            ' Resolves lightweight components depth-first, all of them under All and parts only
            ' under PartsOnly; every child is visited whatever the mode.
            readChildrenIntoUnresolvedComponents =
                Sub(c As Component2)
                    ' Or and And do not short-circuit, so GetPathName is called on every component
                    ' even under All.
                    If Me.ResolveComponents = ResolveComponentType.All _
                    Or (Me.ResolveComponents = ResolveComponentType.PartsOnly And c.GetPathName.EndsWith(".sldprt", StringComparison.InvariantCultureIgnoreCase)) Then

                        Dim suppressionState = CType(c.GetSuppression2, swComponentSuppressionState_e)
                        If suppressionState = swComponentSuppressionState_e.swComponentLightweight OrElse suppressionState = swComponentSuppressionState_e.swComponentFullyLightweight Then
                            logger.LogInformation("Resolving component {0}", c.Name2)
                            c.SetSuppression2(swComponentSuppressionState_e.swComponentResolved)
                        End If
                    End If
                    Dim children = c.GetChildren
                    If children IsNot Nothing Then
                        Dim _children = CType(children, Array)
                        For Each o In _children
                            Dim child = CType(o, Component2)
                            readChildrenIntoUnresolvedComponents(child)
                        Next
                    End If
                End Sub

            ' Resolve-pass job: turns the feature tree off while resolving from the root
            ' component, restores it in Finally, then queues the main traversal so the walk sees
            ' resolved components. The pass starts at rootNative regardless of its argument.
            readChildrenIntoUnresolvedComponentsAsync = Function(ref As Component2)
                                                            Return _
                                                                Sub(e As AsyncJobEngine, token As CancellationToken)
                                                                    Dim doc = CType(rootNative.GetModelDoc2, ModelDoc2)
                                                                    doc.FeatureManager.EnableFeatureTree = False
                                                                    Try
                                                                        readChildrenIntoUnresolvedComponents(rootNative)
                                                                    Finally
                                                                        doc.FeatureManager.EnableFeatureTree = True
                                                                    End Try
                                                                    engine.JobQueue.Enqueue(New AsyncJobEngine.CallbackJob(resolveMissingDocumentsAndReadReferencesAsync(rootReference), True))
                                                                End Sub
                                                        End Function

            ' The resolve pass runs first only when resolution is requested; otherwise the
            ' traversal is queued directly.
            If ResolveComponents <> ResolveComponentType.None Then
                engine.JobQueue.Enqueue(
                    New AsyncJobEngine.CallbackJob(readChildrenIntoUnresolvedComponentsAsync(rootNative), True))
            Else
                engine.JobQueue.Enqueue(
                    New AsyncJobEngine.CallbackJob(resolveMissingDocumentsAndReadReferencesAsync(rootReference), True))
            End If
            ' Runs the queued jobs, including the jobs they queue themselves, observing
            ' cancellationToken.
            engine.Run(cancellationToken)

            ' Numbers rows in pre-order. Children are pushed in descending Index so the lowest
            ' Index is popped first. E.g. a root with children at Index 0 and 1 gets row 0, then
            ' the first child and its whole subtree, then the second child.
            Dim updateSortKeys = Sub(root As IDocumentReference)
                                     Dim stack As New Stack(Of IDocumentReference)
                                     stack.Push(root)
                                     Dim rowNumber As Integer = 0
                                     While stack.Count <> 0
                                         Dim current = stack.Pop
                                         current.RowNumber = rowNumber
                                         rowNumber += 1
                                         For Each child In current.Children.OrderBy(Function(r) -r.Index)
                                             stack.Push(child)
                                         Next
                                     End While
                                 End Sub

            ' Sort-key failures and every exception the engine collected are returned rather than
            ' thrown, so the caller still gets the tree as far as it was read.
            Dim exceptions As New List(Of ReferenceIteratorException)
            Try
                logger.LogVerbose("Updating sort keys...")
                updateSortKeys(rootReference)
            Catch ex As Exception
                logger.LogError(ex.ToString)
                exceptions.Add(New ReferenceIteratorException(ex))
            End Try
            exceptions.AddRange(engine.Exceptions.Select(Function(ex) New ReferenceIteratorException(ex)).ToArray)
            Return New ReferenceIteratorResult(rootReference, index, exceptions)
        End Function

        ''' <summary>
        ''' Merges configuration-specific properties over document-level ones, so a name present in
        ''' both takes the configuration's value; names are compared case-sensitively here.
        ''' </summary>
        Private Function GetProps(doc As ModelDoc2, configuration As String) As IDictionary(Of String, String)
            Dim mgr = doc.Extension.CustomPropertyManager(configuration)
            Dim configurationProps As IDictionary(Of String, String) = GetProps(mgr)
            mgr = doc.Extension.CustomPropertyManager(String.Empty)
            Dim defaultProps = GetProps(mgr)
            configurationProps.ToList.ForEach(Sub(x) defaultProps(x.Key) = x.Value)
            Return defaultProps
        End Function

        ''' <summary>
        ''' Returns an empty dictionary when the manager reports no property names; duplicate names
        ''' would make ToDictionary throw.
        ''' </summary>
        Private Function GetProps(mgr As CustomPropertyManager) As IDictionary(Of String, String)
            Dim propNamesO As Object = Nothing
            Dim propTypesO As Object = Nothing
            Dim propValuesO As Object = Nothing
            Dim resolvedO As Object = Nothing
            Dim link As Object = Nothing
            mgr.GetAll3(propNamesO, propTypesO, propValuesO, resolvedO, link)
            If propNamesO Is Nothing Then
                Return New Dictionary(Of String, String)
            Else
                Dim propKeys = CType(propNamesO, Array).Cast(Of String)
                Dim propValues = CType(propValuesO, Array).Cast(Of String)
                Return propKeys.Zip(propValues, Function(key, value) New KeyValuePair(Of String, String)(key, value)).ToDictionary(Function(kvp) kvp.Key, Function(kvp) kvp.Value)

            End If
        End Function

        ''' <summary>
        ''' Returns the raw name and value arrays as objects. With no properties it substitutes
        ''' empty string arrays, so the Array casts in readDocumentPropertiesAsync yield an empty
        ''' dictionary rather than failing.
        ''' </summary>
        Private Function GetRawProps(mgr As CustomPropertyManager) As Tuple(Of Object, Object)
            Dim propNames As Object = Nothing
            Dim propTypes As Object = Nothing
            Dim propValues As Object = Nothing
            Dim resolvedO As Object = Nothing
            Dim link As Object = Nothing
            mgr.GetAll3(propNames, propTypes, propValues, resolvedO, link)
            If propNames Is Nothing Then
                propNames = Array.CreateInstance(GetType(String), 0)
                propValues = Array.CreateInstance(GetType(String), 0)
            End If

            Return New Tuple(Of Object, Object)(propNames, propValues)
        End Function


    End Class
End Namespace
