' Wraps an open native SolidWorks model (ModelDoc2) as a CAD document of the host framework. Read
' builds the configuration, feature and property-link trees in three passes, and the other members
' forward saving, exporting, printing, preferences and views to the native API. The constructor
' stores the native model and calls AddHandlers. The private handler functions near the end keep
' configuration and feature names, the full path, the active configuration and the native
' reference in step with SolidWorks, and report each change through NotifyOnNext. The export
' members change application-wide preferences and detach events for the duration of one native
' call, then restore them in Finally blocks. Nested calls to DisableGraphicsUpdate and
' EnableGraphicsUpdate share one counter, so only the outermost pair switches the native views.
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Cad
Imports System.ComponentModel
Imports SolbeLia.Library.Common
Imports System.Reflection
Imports SolbeLia.SolidWorks.FileSystem
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Threading
Imports SolbeLia.ObveVik.Activities.Api
Imports System.IO
Imports SolbeLia.Library.Application
Imports System.Windows
Imports System.Windows.Threading
Imports System.Security.Permissions
Imports IFeature = SolbeLia.Interfaces.Cad.IFeature
Imports IConfiguration = SolbeLia.Interfaces.Cad.IConfiguration

Namespace SolbeLia.SolidWorks.CadSession
Partial Public Class Document
	Inherits SolbeLia.Cad.Document

	''' <summary>
	''' Shared by every instance in the process. The constructor copies it into _id and then
	''' increments it, so instances get 0, 1, 2 and so on in creation order.
	''' </summary>
	Shared _nextId As Integer = 0

	''' <summary>
	''' When True, a feature of type name "CutListFolder" marks the document as a weldment in
	''' ReadFeatures, unless sheet metal or weldment was already detected.
	''' </summary>
	Private _readSheetMetalBodyCutListItems As Boolean = True
	Private _id As Integer
	''' <summary>
	''' Filled only by ReadPropertyLinks from drawing notes; PropertyLinks returns this list itself.
	''' </summary>
	Private _propertyLinks As New List(Of IPropertyLink)
	''' <summary>
	''' Set only inside ReadFeatures; nothing in this class resets it to False.
	''' </summary>
	Private _isWeldment As Boolean ' instead of using weldment flag, this member is set to True when weldment feature is detected in order to include weldment profiles into the Global BOM
	Private _isSheetMetal As Boolean ' instead of using sheet metal flag, this member is set to True when sheet metal feature is detected in order to include sheet metal profiles into the Global BOM
	''' <summary>
	''' Nesting depth of DisableGraphicsUpdate. Native views are switched off on the step from 0 to
	''' 1 and back on on the step from 1 to 0.
	''' </summary>
	Private _graphicsDisabledCount As Integer
	''' <summary>
	''' Set to Nothing by Dispose and replaced by DocumentDestroyNotifyHandler when another document
	''' is destroyed, which is why many members check it for Nothing before use.
	''' </summary>
	Private _nativeDocument As ModelDoc2
	''' <summary>
	''' The exports read this flag to reattach handlers afterwards only when they were attached
	''' before the export.
	''' </summary>
	Private _handlersAttached As Boolean

	''' <summary>
	''' Runs three passes in a fixed order: configurations, then features, then property links. Each
	''' pass is skipped once cancellation is requested, and Me is always returned, even when reading
	''' stops early or fails.
	''' </summary>
	Public Overrides Function Read(cancellationToken As CancellationToken) As SolbeLia.Interfaces.Cad.IDocument
		Try
			' Native calls must run on the dispatcher of the document context. A caller on any
			' other thread has each pass marshalled with the synchronous Dispatcher.Invoke; a
			' caller already on that dispatcher runs the pass inline.
			Dim thisDispatcher = CType(Context, DocumentContext).Dispatcher
			If cancellationToken.IsCancellationRequested Then Return Me
			Dim dispatch = Sub(a As Action) a()
			If Dispatcher.CurrentDispatcher IsNot thisDispatcher Then dispatch = Sub(a As Action) thisDispatcher.Invoke(a)
			Using New Library.Diagnostics.TimeMeasure("Reading configurations")
				dispatch(Sub() ReadConfigurations(cancellationToken))
			End Using

			If cancellationToken.IsCancellationRequested Then Return Me
			' Used as the feature callback: returning True stops ReadFeatures. This lambda
			' therefore stops feature reading right after the feature being created when
			' cancellation arrives.
			Dim isCancelled = Function(f As IFeature) cancellationToken.IsCancellationRequested
			Using New Library.Diagnostics.TimeMeasure("Reading features")
				dispatch(Sub() ReadFeatures(isCancelled, cancellationToken))
			End Using

			If cancellationToken.IsCancellationRequested Then Return Me

			Using New Library.Diagnostics.TimeMeasure("Reading property links")
				dispatch(Sub() ReadPropertyLinks(cancellationToken))
			End Using

		Catch ex As Exception
			' An exception in any pass is logged and swallowed. Whatever was built before it stays
			' in the document.
			Trace.TraceError("Error reading document {0}: {1}", Me.FileName, ex.Message)
		End Try
		Return Me
	End Function

	''' <summary>
	''' Pushes a nested dispatcher frame and queues ExitFrame at Background priority. Work already
	''' queued at higher priority runs first; then the frame ends and control returns.
	''' </summary>
	<SecurityPermission(SecurityAction.Demand, Flags:=SecurityPermissionFlag.UnmanagedCode)>
	Private Sub DoEvents()
		Dim nestedFrame As New DispatcherFrame
		Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background, New DispatcherOperationCallback(AddressOf ExitFrame), nestedFrame)
		Dispatcher.PushFrame(nestedFrame)
	End Sub

	''' <summary>
	''' Setting Continue to False makes Dispatcher.PushFrame in DoEvents return.
	''' </summary>
	Private Function ExitFrame(ByVal f As Object) As Object
		CType(f, DispatcherFrame).Continue = False
		Return Nothing
	End Function

	''' <summary>
	''' Adds one configuration with an empty name before any native ones. For parts and assemblies
	''' it then adds one wrapper per native configuration name, and the wrapper whose name matches
	''' the native active configuration becomes the base class's active configuration.
	''' </summary>
	Private Sub ReadConfigurations(cancellationToken As CancellationToken)
		Dim configurationNames As Array = _nativeDocument.GetConfigurationNames()
		Dim conf As New Configuration(Me, String.Empty) ' There is always one configuration
		Configurations.Add(conf.Name, conf)
		' Drawings stop here, so they hold only the configuration with the empty name and no
		' active one is set.
		If _nativeDocument.GetType() = swDocumentTypes_e.swDocDRAWING Then Return
		' The active name is read once, before the loop, and is compared by exact, case-sensitive
		' string equality.
		Dim activeConfigurationName As String = CType(_nativeDocument.ConfigurationManager.ActiveConfiguration, Global.SolidWorks.Interop.sldworks.IConfiguration).Name
		If Not configurationNames Is Nothing Then
			' The native name array is copied into an ArrayList so For Each can cast each element
			' to String.
			Dim confs As New ArrayList(configurationNames)
			For Each configurationName As String In confs
				If cancellationToken.IsCancellationRequested Then Return
				conf = New Configuration(Me, configurationName)
				Configurations.Add(conf.Name, conf)
				If activeConfigurationName = configurationName Then
					MyBase.SetActiveConfiguration(conf)
				End If
			Next
		End If
	End Sub

	''' <summary>
	''' Builds the flat top-level feature list in this order: custom properties, summary info,
	''' settings, then material for parts and assemblies, then the native features. CreateFeature
	''' returns the newest wrapper, or the previous one when the type isn't mapped, so
	''' previousFeature always points at the last feature added. The callback is invoked after most
	''' creations and stops reading when it returns True.
	''' </summary>
	Private Sub ReadFeatures(featureCallback As Func(Of IFeature, Boolean), cancellationToken As CancellationToken)
		Using New Library.TraceCategory()
			' Always a custom properties feature for the current document
			Dim previousFeature As IFeature = CreateFeature(Nothing, FeatureType.CustomProperties, Nothing)
			' Custom properties always exist, so this callback runs even for an empty model.
			If Not featureCallback Is Nothing AndAlso featureCallback.Invoke(previousFeature) Then Return
			' Create parent folder feature for summary info
			previousFeature = CreateFeature(previousFeature, FeatureType.SummaryInfo, Nothing)
			If Not featureCallback Is Nothing AndAlso featureCallback.Invoke(previousFeature) Then Return
			If cancellationToken.IsCancellationRequested Then Return
			' Create parent folder feature for document settings
			previousFeature = CreateFeature(previousFeature, FeatureType.Settings, Nothing)
			' Add document type dependent top-level features
			Select Case Type
				Case DocumentType.Part
					previousFeature = CreateFeature(previousFeature, FeatureType.Material, Nothing)
					If Not featureCallback Is Nothing AndAlso featureCallback.Invoke(previousFeature) Then Return
					' A bend state other than zero is taken as sheet metal. The cast on the next
					' line is valid because Type is Part in this branch.
					If NativeDocument.GetBendState() <> 0 Then _isSheetMetal = True
					If CType(NativeDocument, PartDoc).IsWeldment() Then _isWeldment = True
				Case DocumentType.Assembly
					previousFeature = CreateFeature(previousFeature, FeatureType.Material, Nothing)
				Case DocumentType.Drawing
					ReadSheets(featureCallback, cancellationToken, previousFeature)
			End Select
			' Read model features
			Dim originProfileFeatureName = String.Empty
			' Type name of the native feature used as a fallback anchor for the Attributes
			' feature: "DetailCabinet" in drawings, "OriginProfileFeature" otherwise.
			Select Case _nativeDocument.GetType()
				Case swDocumentTypes_e.swDocDRAWING
					originProfileFeatureName = "DetailCabinet"
				Case Else
					originProfileFeatureName = "OriginProfileFeature"
			End Select
			' GetFeatures(False) gives the native feature array. featureTuples is a deferred LINQ
			' query, so each enumeration below walks the array again and calls Name and
			' GetTypeName2 again.
			Dim featureTuples = From f As Global.SolidWorks.Interop.sldworks.Feature In CType(_nativeDocument.FeatureManager.GetFeatures(False), Array)
								Select (f.Name, f.GetTypeName2(), f)
			' The queue holds one (name, type name, native feature) tuple per native feature, in
			' native order, and drives the Do loop.
			Dim featureQueue = New Queue(Of (String, String, Global.SolidWorks.Interop.sldworks.Feature))(featureTuples)
			' Handle weldment documents
			If _readSheetMetalBodyCutListItems Then
				' For example, a part with a "CutListFolder" feature but no bend state and no
				' weldment flag becomes a weldment, so its cut-list bodies are treated like
				' weldment bodies.
				If (From t In featureTuples Select t.Item2).ToHashSet().Contains("CutListFolder") AndAlso Not (_isWeldment Or _isSheetMetal) Then
					_isWeldment = True
				End If
			End If

			' An empty native feature list makes Dequeue throw InvalidOperationException, which
			' ends reading through the Catch in Read.
			Dim tuple = featureQueue.Dequeue()
			Dim oneUnattachedFeatureReached = False
			Dim lastUnattachedFeature As Global.SolidWorks.Interop.sldworks.Feature = Nothing
			' Each pass handles one tuple: check cancellation, detect sheet metal, map the type,
			' place the Attributes feature if still needed, create the wrapper, then decide
			' whether to continue.
			Do
				Dim featureTypeName = tuple.Item2
				If cancellationToken.IsCancellationRequested Then
					System.Diagnostics.Trace.WriteLine("Cancellation requested. Return.")
					Return
				End If

				' Any single "SheetMetal" feature marks the document as sheet metal; a later
				' feature never clears it.
				Dim sheetMetal As Boolean = featureTypeName = "SheetMetal"
				If sheetMetal Then _isSheetMetal = sheetMetal ' Include sheet metal bodies into the BOM

				' Determine feature type
				Dim ft = FeatureTypeConverter.GetFeatureType(featureTypeName)

				' Until the search ends, each native feature is checked for an attribute of the
				' context's attribute definition. The first one that has it gets an Attributes
				' wrapper inserted just before its own wrapper. An Attributes-type feature without
				' it ends the search without inserting anything.
				If Not oneUnattachedFeatureReached Then
					Dim featureContext As DocumentContext = Me.Context
					' FindAttribute with instance 0 returns Nothing when the feature has no
					' attribute of this definition.
					If CType(tuple.Item3, Global.SolidWorks.Interop.sldworks.Entity).FindAttribute(featureContext.AttributeDefinition, 0) Is Nothing Then
						If ft = FeatureType.Attributes Then oneUnattachedFeatureReached = True
						If featureTypeName = originProfileFeatureName Then lastUnattachedFeature = tuple.Item3
					Else
						oneUnattachedFeatureReached = True
						' The same native feature is wrapped twice here: once as Attributes and
						' once, just after the loop body continues, as its own mapped type.
						previousFeature = CreateFeature(previousFeature, FeatureType.Attributes, tuple.Item3)
						If Not featureCallback Is Nothing AndAlso featureCallback.Invoke(previousFeature) Then
							Trace.TraceInformation("FeatureCallBack return 1")
							Return
						End If
					End If
				End If

				' Create feature
				previousFeature = CreateFeature(previousFeature, ft, tuple.Item3)
				' Does anyone need this feature?
				If Not featureCallback Is Nothing AndAlso featureCallback.Invoke(previousFeature) Then
					Trace.TraceInformation("FeatureCallBack return 2")
					Return
				End If

				' In case we are reading assembly document, do not read deeper than origin feature.
				If featureTypeName = "OriginProfileFeature" Then
					' Assemblies stop reading at the origin feature. Parts and drawings go on with
					' the rest of the queue.
					If Me.Type = DocumentType.Assembly Then
						Trace.TraceInformation("Document is assembly: no need to read past origin.")
						Exit Do
					ElseIf Not (_isWeldment Or _isSheetMetal) Then ' Include weldment bodies into the BOM for weldment parts
						Trace.TraceInformation("Document is not weldment or sheet metal: no need to read past origin.")
					End If
				End If

				' The loop ends after the last tuple has been handled.
				If featureQueue.Count = 0 Then
					Trace.TraceInformation("Feature count 0 exit di")
					Exit Do
				End If

				If featureQueue.Count = 0 Then Exit Do
				tuple = featureQueue.Dequeue()
			Loop
			' Attach the attributes to the origin feature if no attributes were found
			If Not oneUnattachedFeatureReached AndAlso Not lastUnattachedFeature Is Nothing Then
				' Used only when no attributed feature ended the search. For example, if no
				' feature has the attribute and an "OriginProfileFeature" was seen, an Attributes
				' wrapper for that origin is appended after the last feature read.
				previousFeature = CreateFeature(previousFeature, FeatureType.Attributes, lastUnattachedFeature)
				If Not featureCallback Is Nothing AndAlso featureCallback.Invoke(previousFeature) Then
					Trace.TraceInformation("FeatureCallBack return 3")
					Return
				End If
			End If
		End Using
	End Sub

	''' <summary>
	''' Walks the direct sub-features of a native folder feature with GetFirstSubFeature and
	''' GetNextSubFeature, adding each mapped one as a child of parentFeature in native order. A
	''' CutListItem parent first gets custom-properties and material children built on its own
	''' native feature.
	''' </summary>
	Private Sub ReadChildFeatures(parentFeature As Feature, nativeParentFeature As Global.SolidWorks.Interop.sldworks.Feature)
		Dim nativeFeature As Global.SolidWorks.Interop.sldworks.Feature = nativeParentFeature.GetFirstSubFeature
		Dim previousFeature As IFeature = Nothing
		Select Case parentFeature.Type
			Case FeatureType.CutListItem
				previousFeature = CreateChildFeature(previousFeature, FeatureType.CustomProperties, parentFeature, nativeParentFeature)
				previousFeature = CreateChildFeature(previousFeature, FeatureType.Material, parentFeature, nativeParentFeature)
		End Select
		' A sub-feature whose type maps to no wrapper is skipped, because CreateChildFeature then
		' returns previousFeature unchanged.
		While Not nativeFeature Is Nothing
			Dim featureTypeName = nativeFeature.GetTypeName2
			Dim ft As FeatureType = FeatureTypeConverter.GetFeatureType(featureTypeName)
			previousFeature = CreateChildFeature(previousFeature, ft, parentFeature, nativeFeature)
			nativeFeature = nativeFeature.GetNextSubFeature()
		End While
	End Sub

	''' <summary>
	''' Maps a feature type to its wrapper and adds the wrapper to the document's top-level
	''' features. CutListItems, CutListItem and Sheet read their sub-features through
	''' ReadChildFeatures right after construction, before MyBase.AddFeature runs. previousFeature
	''' only serves as the return value when the type has no wrapper.
	''' </summary>
	Private Function CreateFeature(previousFeature As IFeature, newFeatureType As FeatureType, nativeFeature As Global.SolidWorks.Interop.sldworks.Feature) As IFeature
		Dim featureClass As Feature = Nothing
		Select Case newFeatureType
			Case FeatureType.CustomProperties : featureClass = New CustomProperties(Me, nativeFeature)
			Case FeatureType.BodyFeature : featureClass = New BodyFeature(Me, nativeFeature)
			Case FeatureType.CutListItems : featureClass = New CutListItems(Me, nativeFeature) : ReadChildFeatures(featureClass, nativeFeature)
			Case FeatureType.CutListItem : featureClass = New CutListItem(Me, nativeFeature) : ReadChildFeatures(featureClass, nativeFeature)
			Case FeatureType.Settings : featureClass = New DocumentSettings(Me)
			Case FeatureType.SummaryInfo : featureClass = New SummaryInfo(Me)
			Case FeatureType.Attributes : featureClass = New Attributes(Me, nativeFeature)
			Case FeatureType.Material : featureClass = New MaterialData(Me, nativeFeature)
			Case FeatureType.Sheet : featureClass = New Sheet(Me, nativeFeature) : ReadChildFeatures(featureClass, nativeFeature)
			Case FeatureType.ExternallySavedBody : featureClass = New ExternallySavedBody(Me, nativeFeature)
			Case FeatureType.MirroredPart : featureClass = New MirroredPart(Me, nativeFeature)
			Case FeatureType.ImportedPart : featureClass = New ImportedPart(Me, nativeFeature)
		End Select
		' An unmapped type such as one from an unknown type name adds nothing, so chained callers
		' keep their last real feature.
		If featureClass Is Nothing Then Return previousFeature
		' Add child feature and connect the two features
		MyBase.AddFeature(featureClass)
		Return featureClass
	End Function

	''' <summary>
	''' Builds a wrapper owned by parentFeature and adds it under that parent through the
	''' two-argument AddFeature. Unlike CreateFeature, it never reads sub-features, except the
	''' custom-properties and material children it adds for a CutListItem.
	''' </summary>
	Private Function CreateChildFeature(previousFeature As IFeature, newFeatureType As FeatureType, parentFeature As Feature, nativeFeature As Global.SolidWorks.Interop.sldworks.Feature) As IFeature
		Dim childFeature As Feature = Nothing
		Select Case newFeatureType
			Case FeatureType.CustomProperties : childFeature = New CustomProperties(parentFeature, nativeFeature)
			Case FeatureType.BodyFeature : childFeature = New BodyFeature(parentFeature, nativeFeature)
			Case FeatureType.CutListItem : childFeature = New CutListItem(parentFeature, nativeFeature)
			Case FeatureType.CutListItems : childFeature = New CutListItems(Me, nativeFeature)
			Case FeatureType.Attributes : childFeature = New Attributes(parentFeature, nativeFeature)
			Case FeatureType.Material : childFeature = New MaterialData(parentFeature, nativeFeature)
			Case FeatureType.View : childFeature = New View(parentFeature, nativeFeature)
			' These types create no child wrapper, so the previous feature is returned.
			Case FeatureType.SummaryInfo,
				FeatureType.Settings ' do not read any info from these folders
		End Select
		If childFeature Is Nothing Then Return previousFeature
		' Add child feature and connect the two features
		MyBase.AddFeature(parentFeature, childFeature)
		' Read special children
		Select Case newFeatureType
			' Each cut-list item gets its own custom-properties and material children. Both are
			' built on the same native feature as the item.
			Case FeatureType.CutListItem
				Dim cpfn = CreateChildFeature(Nothing, FeatureType.CustomProperties, childFeature, nativeFeature)
				CreateChildFeature(cpfn, FeatureType.Material, childFeature, nativeFeature)
		End Select
		Return childFeature
	End Function

	Private Sub ReadSheets(featureCallback As Func(Of IFeature, Boolean), cancellationToken As CancellationToken, previousFeature As IFeature)
	End Sub

	''' <summary>
	''' Only drawings contribute links; part and assembly documents fall through the empty Case.
	''' Each view is visited through GetFirstView and GetNextView, and each note whose linked text
	''' contains "$PRP" yields one PropertyLink of a property name and a target.
	''' </summary>
	Private Sub ReadPropertyLinks(cancellationToken As CancellationToken)
		Dim linkText As String
		Dim linkTarget As PropertyLinkTarget
		Dim linkSource As String
		With _nativeDocument
			Select Case CType(.GetType(), swDocumentTypes_e)
				Case swDocumentTypes_e.swDocPART, swDocumentTypes_e.swDocASSEMBLY
				Case Else
					Dim drawing = CType(_nativeDocument, DrawingDoc)
					' Iterate through all views
					Dim drawingView = CType(drawing.GetFirstView, Global.SolidWorks.Interop.sldworks.View)
					While Not drawingView Is Nothing
						' A view that returns no notes is treated as an empty array.
						Dim noteArray As Array = If(CType(drawingView.GetNotes, Array), New Object() {})
						For Each viewNote As Global.SolidWorks.Interop.sldworks.Note In noteArray
							If cancellationToken.IsCancellationRequested Then Return
							linkText = viewNote.PropertyLinkedText
							If Not String.IsNullOrEmpty(linkText) Then
								' The general format for a property link is $PRP:"PROPERTY" i.e. $PRP:"COMMON_MATERIAL"
								Dim dollarPrpIndex As Integer = linkText.IndexOf("$PRP")
								If dollarPrpIndex >= 0 Then
									' The prefix runs from "$PRP" up to the first colon after it.
									' A missing colon gives IndexOf -1 and a negative count, so
									' the note is skipped.
									Dim count As Integer = linkText.IndexOf(":", dollarPrpIndex) - dollarPrpIndex
									If count > 0 Then
										linkSource = linkText.Substring(dollarPrpIndex, count)
										' Trace for $PRPSHEET:"Material": "$PRP" is at 0 and the
										' colon at 9, so count is 9 and linkSource is "$PRPSHEET".
										' The first quote is at 10, so the name starts at 11. The
										' closing quote is at 19, so count is 8 and the identifier
										' is "Material".
										dollarPrpIndex = linkText.IndexOf("""", dollarPrpIndex) + 1
										If dollarPrpIndex >= 0 Then
											count = linkText.IndexOf("""", dollarPrpIndex) - dollarPrpIndex
											If count > 0 Then
												Dim propertyIdentifier As String = linkText.Substring(dollarPrpIndex, count)
												' The prefix selects the link target. For example,
												' "$PRPSHEET" maps to
												' ViewSpecifiedInSheetProperties.
												Select Case linkSource
													Case "$PRP" : linkTarget = PropertyLinkTarget.CurrentDocument
													Case "$PRPSHEET" : linkTarget = PropertyLinkTarget.ViewSpecifiedInSheetProperties
													Case "$PRPVIEW" : linkTarget = PropertyLinkTarget.ViewSpecifiedByAnnotation
													Case "$PRPMODEL" : linkTarget = PropertyLinkTarget.AnnotationTargetComponent
													Case "$PRPWLD" : linkTarget = PropertyLinkTarget.AnnotationTargetCutListItem
												End Select
												Dim link As IPropertyLink = New PropertyLink(propertyIdentifier, linkTarget)
												_propertyLinks.Add(link)
											End If
										End If
									End If
								End If
							End If
						Next
						drawingView = CType(drawingView.GetNextView, Global.SolidWorks.Interop.sldworks.View)
					End While
			End Select
		End With
	End Sub
#Region " Constructor "
	''' <summary>
	''' Called with the native model. The base class receives the name the context derives from it.
	''' _nativeDocument is set before AddHandlers runs.
	''' </summary>
	Friend Sub New(context As IDocumentContext, document As ModelDoc2)
		MyBase.New(context, CType(context, DocumentContext).GetPathNameOrTitle(document))
		_nativeDocument = document
		_id = _nextId
		_nextId += 1
		' Subscribes to native notifications for this model. _handlersAttached reflects that state
		' for the exports.
		AddHandlers()
	End Sub
#End Region

	Public Overrides ReadOnly Property PropertyLinks() As System.Collections.Generic.IEnumerable(Of IPropertyLink)
		Get
			Return _propertyLinks
		End Get
	End Property

	''' <summary>
	''' A document counts as having its own window when the native model has an active view.
	''' </summary>
	Public Overrides ReadOnly Property HasOwnWindow() As Boolean
		Get
			If _nativeDocument Is Nothing Then Return False
			Return Not _nativeDocument.ActiveView Is Nothing
		End Get
	End Property

	Public Overrides ReadOnly Property IsViewOnly() As Boolean
		Get
			If _nativeDocument Is Nothing Then Return False
			Return _nativeDocument.IsOpenedViewOnly
		End Get
	End Property

	Public Overrides ReadOnly Property IsWeldment() As Boolean
		Get
			Return _isWeldment
		End Get
	End Property

	Public Overrides ReadOnly Property IsSheetMetal() As Boolean
		Get
			Return _isSheetMetal
		End Get
	End Property

	''' <summary>
	''' Reports the native dirty flag, so edits made in SolidWorks directly are included.
	''' </summary>
	Public Overrides ReadOnly Property HasUnsavedChanges() As Boolean
		Get
			Return NativeDocument.GetSaveFlag()
		End Get
	End Property

	''' <summary>
	''' For drawings, the native current sheet is looked up by name among the top-level Features.
	''' Other types, and drawings whose sheet has no feature under that name, fall back to the base
	''' implementation.
	''' </summary>
	Public Overrides ReadOnly Property ActiveSheet() As IFeature
		Get
			If Type = DocumentType.Drawing Then
				Dim activeSheetName As String = CType(CType(NativeDocument, DrawingDoc).GetCurrentSheet, Global.SolidWorks.Interop.sldworks.Sheet).GetName
				If Features.ContainsKey(activeSheetName) Then Return Features(activeSheetName)
				Return MyBase.ActiveSheet
			End If
			Return MyBase.ActiveSheet
		End Get
	End Property

	''' <summary>
	''' Delegates to the document that the CadSession context returns for the same path. That
	''' document is read and connected before the call and is disposed by Using afterwards. With no
	''' such context, the result is False.
	''' </summary>
	Public Overrides Function SavePreviewBitmap(ByVal targetPath As String) As Boolean
		Dim cadContext As IDocumentContext = Me.Context.ContextService.GetContext(DocumentContextType.CadSession)
		If cadContext Is Nothing Then Return False
		Using cadDocument As SolbeLia.Interfaces.Cad.IDocument = cadContext.GetDocument(Me.FullPath)
			cadDocument.Read(CancellationToken.None)
			cadDocument.OpenConnection(True)
			Return cadDocument.SavePreviewBitmap(targetPath)
		End Using
	End Function

	''' <summary>
	''' Same delegation as SavePreviewBitmap. It returns Nothing when the CadSession context is
	''' missing.
	''' </summary>
	Public Overrides Function GetPreviewBitmapBytes() As Byte()
		Dim cadContext As IDocumentContext = Me.Context.ContextService.GetContext(DocumentContextType.CadSession)
		If cadContext Is Nothing Then Return Nothing
		Using cadDocument As SolbeLia.Interfaces.Cad.IDocument = cadContext.GetDocument(Me.FullPath)
			cadDocument.Read(CancellationToken.None)
			cadDocument.OpenConnection(True)
			Return cadDocument.GetPreviewBitmapBytes
		End Using
	End Function

	''' <summary>
	''' Applies only to drawings. Orientation, raw paper size and raw paper source are copied from
	''' the .NET PageSettings, and the paper dimensions are converted as below.
	''' </summary>
	Public Overrides Sub SetPageSetup(pageSettings As System.Drawing.Printing.PageSettings, scaleToFit As Boolean, drawingColor As DrawingColor)
		Dim modelDoc As ModelDoc2 = Me.NativeDocument
		If modelDoc Is Nothing OrElse modelDoc.GetType() <> swDocumentTypes_e.swDocDRAWING Then Return
		Dim drawing As DrawingDoc = modelDoc
		Dim currentSheet As Global.SolidWorks.Interop.sldworks.Sheet = drawing.GetCurrentSheet
		Dim swPageSetup As Global.SolidWorks.Interop.sldworks.PageSetup = modelDoc.PageSetup
		If pageSettings.Landscape Then
			swPageSetup.Orientation = swPageSetupOrientation_e.swPageSetupOrientation_Landscape
		Else
			swPageSetup.Orientation = swPageSetupOrientation_e.swPageSetupOrientation_Portrait
		End If
		swPageSetup.PrinterPaperSize = pageSettings.PaperSize.RawKind
		swPageSetup.PrinterPaperSource = pageSettings.PaperSource.RawKind
		' PaperSize uses hundredths of an inch, and multiplying by 0.254 gives millimetres. For
		' example, Letter width 850 becomes 215.9, which CInt rounds to 216.
		swPageSetup.PrinterPaperWidth = CInt(pageSettings.PaperSize.Width * 0.254)
		swPageSetup.PrinterPaperLength = CInt(pageSettings.PaperSize.Height * 0.254)
		swPageSetup.ScaleToFit = scaleToFit
		' PageSetup is fetched again before DrawingColor is set; the enum value is passed on
		' unchanged.
		swPageSetup = modelDoc.PageSetup
		swPageSetup.DrawingColor = drawingColor
	End Sub

	''' <summary>
	''' Prints only the drawing's current sheet to the named printer. UsePageSetup is switched to 2
	''' for the print, as the comment below says, and put back afterwards.
	''' </summary>
	Public Overrides Sub PrintCurrentPage(ByVal printerSettings As System.Drawing.Printing.PrinterSettings)
		Dim modelDoc As ModelDoc2 = Me.NativeDocument
		If modelDoc Is Nothing Then Return
		Dim nativeExtension As ModelDocExtension = modelDoc.Extension
		If modelDoc.GetType <> swDocumentTypes_e.swDocDRAWING Then Return
		Dim pageSetupFlags = nativeExtension.UsePageSetup
		' Use the page setup of the drawing sheet
		nativeExtension.UsePageSetup = 2
		Dim drawing As DrawingDoc = modelDoc
		Dim currentSheet As Global.SolidWorks.Interop.sldworks.Sheet = drawing.GetCurrentSheet
		Dim activeSheetName = currentSheet.GetName
		' The native print range is 1-based. For sheets A, B and C with B current, IndexOf gives
		' 1, so sheetIndex is 2 and the range is 2 to 2.
		Dim sheetIndex = CType(drawing.GetSheetNames, Array).Cast(Of String).ToList.IndexOf(activeSheetName) + 1
		Dim printSpec As PrintSpecification = modelDoc.Extension.GetPrintSpecification()
		printSpec.AddPrintRange(sheetIndex, sheetIndex)
		nativeExtension.PrintOut4(printerSettings.PrinterName, String.Empty, printSpec)
		nativeExtension.UsePageSetup = pageSetupFlags
	End Sub

	''' <summary>
	''' Has no effect on parts and assemblies. For drawings, the sheet name is passed to the native
	''' call unchanged.
	''' </summary>
	Public Overrides Sub ActivateSheet(ByVal sheetName As String)
		If Not NativeDocument.GetType = swDocumentTypes_e.swDocDRAWING Then Return
		Dim draw As DrawingDoc = NativeDocument
		draw.ActivateSheet(sheetName)
	End Sub

	''' <summary>
	''' Counts nested calls. Only the first call disables the feature tree and graphics in every
	''' model view. Trace: Disable, Disable gives 2; Enable gives 1 and stays disabled; a further
	''' Enable gives 0 and re-enables.
	''' </summary>
	Public Overrides Function DisableGraphicsUpdate() As Integer
		If _nativeDocument Is Nothing Then Throw New InvalidOperationException("Failed to disable graphics: document is not initialized properly.")
		If _graphicsDisabledCount = 0 Then
			' Disable feature manager
			_nativeDocument.FeatureManager.EnableFeatureTree = False
			' Every model view of the document is visited through GetFirstModelView and GetNext.
			Dim currentView As ModelView = _nativeDocument.GetFirstModelView()
			While Not currentView Is Nothing
				currentView.EnableGraphicsUpdate = False
				currentView = currentView.GetNext()
			End While
		End If
		_graphicsDisabledCount += 1
		Return _graphicsDisabledCount
	End Function

	''' <summary>
	''' Calls made while the counter is already 0 change nothing and return 0, so surplus Enable
	''' calls can't drive the count negative.
	''' </summary>
	Public Overrides Function EnableGraphicsUpdate() As Integer
		If _nativeDocument Is Nothing Then Throw New InvalidOperationException("Failed to enable graphics: document is not initialized properly.")
		If _graphicsDisabledCount > 0 Then
			_graphicsDisabledCount -= 1
			If _graphicsDisabledCount = 0 Then
				' Enable feature manager
				_nativeDocument.FeatureManager.EnableFeatureTree = True
				Dim currentView As ModelView = _nativeDocument.GetFirstModelView()
				While Not currentView Is Nothing
					currentView.EnableGraphicsUpdate = True
					currentView = currentView.GetNext()
				End While
			End If
		End If
		Return _graphicsDisabledCount
	End Function

	''' <summary>
	''' Only component features get a native identifier, built from the persistent reference bytes
	''' of the underlying Component2. An empty or missing reference, and every other type, uses the
	''' base implementation. A feature not of this assembly's Feature class yields an empty string.
	''' </summary>
	Public Overrides Function CreateNativeIdentifier(ByVal feature As IFeature) As String
		If feature Is Nothing Then Throw New ArgumentNullException("feature")
		Dim f As Feature = TryCast(feature, Feature)
		If f Is Nothing Then Return String.Empty
		Dim identifier As NativeIdentifier = Nothing
		Select Case feature.Type
			Case FeatureType.Component
				Dim component = TryCast(f.NativeFeature.GetSpecificFeature2, Global.SolidWorks.Interop.sldworks.Component2)
				If Not component Is Nothing Then
					Dim e = CType(NativeDocument.Extension.GetPersistReference3(component), Array)
					If Not e Is Nothing AndAlso e.Length > 0 Then identifier = New NativeIdentifier(e)
				End If
		End Select
		If identifier Is Nothing Then
			Return MyBase.CreateNativeIdentifier(feature)
		Else
			Return identifier.ToString
		End If
	End Function

	''' <summary>
	''' The selection manager works directly on the native model with the given filter.
	''' </summary>
	Protected Overrides Function CreateSelectionManager(selectionFilter As SelectionType) As ISelectionManager
		Return New SolidWorksSelectionManager(Me._nativeDocument, selectionFilter)
	End Function

	''' <summary>
	''' Activation is looked up by FullPath. Any error code other than zero counts as failure.
	''' </summary>
	Public Overrides Function Activate() As Boolean
		Dim verror As Integer
		DirectCast(Context, DocumentContext).SolidWorks.ActivateDoc2(Me.FullPath, True, verror)
		If verror = 0 Then Return True
		Return False
	End Function

	''' <summary>
	''' Saves in place through Save3 with the option value 1; native error and warning codes are
	''' discarded.
	''' </summary>
	Public Overrides Function Save() As Boolean
		Dim modelDoc As ModelDoc2 = Me.NativeDocument
		Dim swFileSaveTypes_e As Integer = 1
		Dim errors As Integer
		Dim warnings As Integer
		Return modelDoc.Save3(swFileSaveTypes_e, errors, warnings)
	End Function

	''' <summary>
	''' Silent save in the current file version. After success, the native save notification updates
	''' FullPath through FileSavePostNotifyHandler.
	''' </summary>
	Public Overrides Function SaveAs(ByVal fileName As String) As Boolean
		Dim saveAsOptions As Integer = swSaveAsOptions_e.swSaveAsOptions_Silent
		Dim errors As Integer
		Dim warnings As Integer
		Return NativeDocument.SaveAs4(fileName, swSaveAsVersion_e.swSaveAsCurrentVersion, saveAsOptions, errors, warnings)
	End Function

	''' <summary>
	''' The Copy flag leaves this document on its original path. The new file is then opened as a
	''' separate document through the context service.
	''' </summary>
	Public Overrides Function SaveAsCopy(ByVal fileName As String) As SolbeLia.Interfaces.Cad.IDocument
		Dim saveAsOptions As Integer = swSaveAsOptions_e.swSaveAsOptions_Silent Or swSaveAsOptions_e.swSaveAsOptions_Copy
		Dim errors As Integer
		Dim warnings As Integer
		If NativeDocument.SaveAs4(fileName, swSaveAsVersion_e.swSaveAsCurrentVersion, saveAsOptions, errors, warnings) Then
			Return CType(Context.ContextService, IDocumentContext).GetDocument(fileName)
		End If
		Return Nothing
	End Function

	''' <summary>
	''' Exports a drawing to PDF either for the current sheet or for the sheets the name filters
	''' pass. Handlers are detached and the context's application object is cleared during the
	''' native SaveAs, so the export raises no feeds. Both are restored afterwards, together with
	''' the global view-after-saving setting.
	''' </summary>
	Public Overrides Function ExportPdf(ByVal fileName As String, ByVal activeSheetOnly As Boolean, ByVal includeSheets As String, ByVal excludeSheets As String, ByVal excludeEmptySheets As Boolean) As Boolean
		Dim handlersAttached As Boolean = _handlersAttached
		If _handlersAttached Then Me.RemoveHandlers()
		Dim swContext As DocumentContext = CType(Context, DocumentContext)
		Dim swApplication As SldWorks = swContext.SolidWorks
		Dim pdfData As ExportPdfData = swApplication.GetExportFileData(swExportDataFileType_e.swExportPdfData)
		' The PDF export data is global to the application, so its ViewPdfAfterSaving value is
		' saved and switched off, and the Finally block writes it back.
		Dim exportPdfViewSave = pdfData.ViewPdfAfterSaving
		pdfData.ViewPdfAfterSaving = False
		Dim saveOption As Integer
		Dim errors As Integer
		Dim warnings As Integer
		If activeSheetOnly Then
			pdfData.SetSheets(swExportDataSheetsToExport_e.swExportData_ExportCurrentSheet, Nothing)
		Else
			' With no inclusion list, "*" includes every sheet name.
			If String.IsNullOrEmpty(includeSheets) Then includeSheets = "*"
			If excludeSheets Is Nothing Then excludeSheets = String.Empty
			' Both lists are lowercased, split on commas and trimmed; their entries are VB Like
			' patterns matched against lowercased sheet names.
			Dim inclusions = From s As String In includeSheets.ToLowerInvariant.Split(","c)
							 Select s.Trim
			Dim exclusions = From s As String In excludeSheets.ToLowerInvariant.Split(","c)
							 Select s.Trim
			Dim drawing As DrawingDoc = NativeDocument
			Dim sheetIsEmpty =
				Function(name As String) As Boolean
					' A sheet counts as not empty when, in some inner view array, the first view
					' after the sheet's own view that has a sheet lies on that sheet. With no
					' views at all, every sheet is empty.
					Dim va = CType(drawing.GetViews, Array)
					If va Is Nothing OrElse va.Length = 0 Then Return True
					For Each v As Array In va
						For Each v2 As Global.SolidWorks.Interop.sldworks.View In v.Cast(Of Object).Skip(1)
							Dim sh = v2.Sheet
							If Not sh Is Nothing Then
								If sh.GetName.ToLowerInvariant <> name Then
									Exit For
								End If
								Return False
							End If
						Next
					Next
					Return True
				End Function
			' Checks run in this order: the empty-sheet test, then exclusions, then inclusions. An
			' exclusion therefore wins over an inclusion. For example, include "sheet*" and
			' exclude "sheet2" over Sheet1, Sheet2 and Cover keeps only Sheet1.
			Dim includeSheet =
				Function(name As String) As Boolean
					name = name.ToLowerInvariant
					If excludeEmptySheets AndAlso sheetIsEmpty(name) Then Return False
					For Each p In exclusions
						If name Like p Then
							Return False
						End If
					Next
					For Each p In inclusions
						If name Like p Then
							Return True
						End If
					Next
					Return False
				End Function
			' Sheet names are taken in native order, and only those that pass includeSheet are
			' given to the export data.
			Dim filteredSheets = (From s In CType(drawing.GetSheetNames, String())
								  Where includeSheet(s)).ToArray
			pdfData.SetSheets(swExportDataSheetsToExport_e.swExportData_ExportSpecifiedSheets, filteredSheets)
		End If
		saveOption = swSaveAsOptions_e.swSaveAsOptions_Silent Or swSaveAsOptions_e.swSaveAsOptions_Copy
		Dim exported As Boolean
		Try
			' Do not raise any events when exporting the file
			swContext.SolidWorks = Nothing
			exported = NativeDocument.Extension.SaveAs(fileName, swSaveAsVersion_e.swSaveAsCurrentVersion, saveOption, pdfData, errors, warnings)
		Finally
			' Restore application object and raising events
			swContext.SolidWorks = swApplication
			pdfData.ViewPdfAfterSaving = exportPdfViewSave
		End Try
		' Handlers are reattached only when they were attached on entry.
		If handlersAttached Then Me.AddHandlers()
		Return exported
	End Function

	''' <summary>
	''' Exports to DXF, DWG or another format chosen by the file extension. Multi-sheet, DXF
	''' version, scale and mapping-file preferences are set on the application for this call, and
	''' the outer Finally writes back the values it captured. Handlers are detached and the
	''' application object cleared during the native call, as in ExportPdf.
	''' </summary>
	Public Overrides Function Export(ByVal fileName As String, Optional ByVal activeSheetOnly As Boolean = False, Optional ByVal dxfVersion As DxfVersion? = Nothing, Optional ByVal useMapFile As Boolean = False, Optional ByVal mapFileName As String = Nothing, Optional scaleOutput1to1 As Boolean = False) As Boolean
		' User preference identifiers of the DXF/DWG export
		Const dxfVersionOption As Integer = 0
		Const dxfMappingFileIndexOption As Integer = 2
		Const dxfScaleOption As Integer = 136
		Const dxfMultiSheetOption As Integer = 253
		Const dxfMappingToggle As Integer = 8
		Const dxfMappingFilesOption As Integer = 0
		Dim originalDxfFormat As swDxfFormat_e
		Dim errors As Integer
		Dim warnings As Integer
		Dim exportResult As Boolean
		Dim saveOption As Integer = swSaveAsOptions_e.swSaveAsOptions_Silent Or swSaveAsOptions_e.swSaveAsOptions_Copy
		Dim swContext As DocumentContext = CType(Context, DocumentContext)
		Dim swApplication As SldWorks = swContext.SolidWorks
		' This is the value the outer Finally writes back if reading the real setting fails.
		Dim dxfMultiSheetSetting As swDxfMultisheet_e = CType(2, swDxfMultisheet_e)
		Dim originalMapFile As Boolean = False
		Dim originalScaleSetting As Integer = 0
		Try
			' These preferences are application-wide. The current multi-sheet value is captured
			' first so the Finally block can restore it.
			dxfMultiSheetSetting = CType(swApplication.GetUserPreferenceIntegerValue(dxfMultiSheetOption), swDxfMultisheet_e)
			If dxfVersion.HasValue Then
				originalDxfFormat = CType(swApplication.GetUserPreferenceIntegerValue(dxfVersionOption), swDxfFormat_e)
				swApplication.SetUserPreferenceIntegerValue(dxfVersionOption, CInt(dxfVersion.Value))
			End If
			' 0 is written for the active sheet only and 2 otherwise; both values are passed as
			' they stand.
			If activeSheetOnly Then
				swApplication.SetUserPreferenceIntegerValue(dxfMultiSheetOption, 0)
			Else
				swApplication.SetUserPreferenceIntegerValue(dxfMultiSheetOption, 2)
			End If
			If scaleOutput1to1 Then
				originalScaleSetting = swApplication.GetUserPreferenceIntegerValue(dxfScaleOption)
				swApplication.SetUserPreferenceIntegerValue(dxfScaleOption, 1)
			End If
			' The mapping-file list is a newline-separated string. The requested file is matched
			' without regard to case; if it is absent, it is appended and the list is written
			' back. Either way, its 0-based index is selected.
			If useMapFile Then
				originalMapFile = swApplication.GetUserPreferenceToggle(dxfMappingToggle)
				Dim fileNames As String = swApplication.GetUserPreferenceStringListValue(dxfMappingFilesOption)
				Dim files = From f As String In fileNames.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries) Select f.ToLower
				Dim mapFileIndex As Integer
				' For example, with the list "a.txt" and "b.txt", "B.TXT" selects index 1, while
				' "c.txt" is appended and selects index 2.
				If files.Contains(mapFileName.ToLower) Then
					mapFileIndex = files.ToList.IndexOf(mapFileName.ToLower)
				Else
					files = files.Append(mapFileName)
					fileNames = String.Join(vbCrLf, files)
					swApplication.SetUserPreferenceStringListValue(dxfMappingFilesOption, fileNames)
					mapFileIndex = files.Count - 1
				End If
				swApplication.SetUserPreferenceToggle(dxfMappingToggle, True)
				swApplication.SetUserPreferenceIntegerValue(dxfMappingFileIndexOption, mapFileIndex)
			End If
			' Handler state is captured before detaching so it can be restored after the save.
			Dim handlersAttached As Boolean = _handlersAttached
			If _handlersAttached Then Me.RemoveHandlers()
			' Do not raise any events when exporting the file
			swContext.SolidWorks = Nothing
			Dim pdfData As ExportPdfData = swApplication.GetExportFileData(swExportDataFileType_e.swExportPdfData)
			Dim exportPdfViewSave = pdfData.ViewPdfAfterSaving
			pdfData.ViewPdfAfterSaving = False
			Try
				Dim extension = IO.Path.GetExtension(fileName).ToLowerInvariant
				' Parts written to DXF or DWG go through ExportToDWG2 with the sheet-metal export
				' option and the fixed transformation array. Drawings, assemblies and every other
				' extension use Extension.SaveAs3 with the copy flag.
				If extension = ".dxf" OrElse extension = ".dwg" Then
					If NativeDocument.GetType = swDocumentTypes_e.swDocPART Then
						Dim part As PartDoc = NativeDocument
						Dim exportToDWG = swExportToDWG_e.swExportToDWG_ExportSheetMetal
						Dim vTransformation As Double() = New Double(11) {0, 0, 0, 1, 0, 0, 0, 1, 0, 0, 0, 1}
						exportResult = part.ExportToDWG2(fileName, NativeDocument.GetPathName, exportToDWG, True, vTransformation, False, False, saveOption, Nothing)
					Else
						exportResult = NativeDocument.Extension.SaveAs3(fileName, swSaveAsVersion_e.swSaveAsCurrentVersion, saveOption, Nothing, Nothing, errors, warnings)
					End If
				Else
					exportResult = NativeDocument.Extension.SaveAs3(fileName, swSaveAsVersion_e.swSaveAsCurrentVersion, saveOption, Nothing, Nothing, errors, warnings)
				End If
			Finally
				swContext.SolidWorks = swApplication
				pdfData.ViewPdfAfterSaving = exportPdfViewSave
			End Try
			If handlersAttached Then Me.AddHandlers()
			Return exportResult
		Finally
			' Runs on success, failure and exception. Each preference that was changed earlier is
			' written back only under the same condition that changed it.
			swApplication.SetUserPreferenceIntegerValue(dxfMultiSheetOption, dxfMultiSheetSetting)
			If useMapFile Then swApplication.SetUserPreferenceToggle(dxfMappingToggle, originalMapFile)
			If scaleOutput1to1 Then swApplication.SetUserPreferenceIntegerValue(dxfScaleOption, originalScaleSetting)
			If dxfVersion.HasValue Then swApplication.SetUserPreferenceIntegerValue(dxfVersionOption, originalDxfFormat)
		End Try
	End Function

	''' <summary>
	''' Notifications are suppressed while SolidWorks closes the file and resumed even if QuitDoc
	''' throws. The base class then finishes closing the wrapper.
	''' </summary>
	Public Overrides Sub Close()
		Try
			Context.SuppressNotifications()
			DirectCast(Context, DocumentContext).SolidWorks.QuitDoc(Me.FullPath)
		Finally
			Context.ResumeNotifications(False)
		End Try
		MyBase.Close()
	End Sub

	''' <summary>
	''' Only assemblies are affected. Every lightweight component is resolved to full.
	''' </summary>
	Public Overrides Sub ResolveLightweightComponents()
		If Not _nativeDocument Is Nothing AndAlso _nativeDocument.GetType() = swDocumentTypes_e.swDocASSEMBLY Then
			CType(_nativeDocument, AssemblyDoc).ResolveAllLightWeightComponents(False)
		End If
	End Sub

#Region " Native Properties and Methods "
	<CLSCompliant(False)>
	Public ReadOnly Property NativeDocument As ModelDoc2
		Get
			Return _nativeDocument
		End Get
	End Property

	''' <summary>
	''' Maps the native document type to the framework enum. Types other than part, assembly and
	''' drawing become Unknown.
	''' </summary>
	Public Overrides ReadOnly Property Type() As SolbeLia.Interfaces.Cad.DocumentType
		Get
			Select Case NativeDocument.GetType
				Case swDocumentTypes_e.swDocPART : Return DocumentType.Part
				Case swDocumentTypes_e.swDocASSEMBLY : Return DocumentType.Assembly
				Case swDocumentTypes_e.swDocDRAWING : Return DocumentType.Drawing
				Case Else : Return DocumentType.Unknown
			End Select
		End Get
	End Property

	''' <summary>
	''' Looks up the wrapper by the native active configuration's name. It returns Nothing for a
	''' disposed document, for drawings, and for names that Configurations doesn't hold.
	''' </summary>
	Public Overrides Function GetActiveConfiguration() As IConfiguration
		If IsDisposed Then Return Nothing
		If Type = DocumentType.Drawing Then Return Nothing
		Dim nativeActiveConfiguration As Global.SolidWorks.Interop.sldworks.Configuration = NativeDocument.ConfigurationManager.ActiveConfiguration
		If Configurations.ContainsKey(nativeActiveConfiguration.Name) Then Return Configurations(nativeActiveConfiguration.Name)
		Return Nothing
	End Function

	''' <summary>
	''' Handlers are removed and the native reference dropped only on the first call. The base
	''' Dispose runs on every call.
	''' </summary>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If Not IsDisposed Then
			Me.RemoveHandlers()
			Me._nativeDocument = Nothing
		End If
		MyBase.Dispose(disposing)
	End Sub

	Public Overrides Sub SetSaveFlag()
		NativeDocument.SetSaveFlag()
	End Sub

	''' <summary>
	''' Lists the files the native model depends on, each with a flag and a version string. Parts
	''' mark none as existing, drawings mark all, and assemblies mark a file only when a component
	''' uses it, with that component's referenced configuration as the version.
	''' </summary>
	Public Overrides Function GetRerefencedDoucumentInfos() As System.Collections.Generic.IEnumerable(Of DocumentReferenceInfo)
		If IsDisposed Then Throw New ObjectDisposedException(FullPath)
		Dim matchFunction As Func(Of String, Boolean) = Function(name As String) True
		Dim versionEntityFunction As Func(Of String, String) = Function(name As String)
																   Return String.Empty
															   End Function
		Select Case NativeDocument.GetType
			Case swDocumentTypes_e.swDocPART
				matchFunction = Function(name As String) False
			Case swDocumentTypes_e.swDocASSEMBLY
				Dim components = CType(CType(NativeDocument, AssemblyDoc).GetComponents(True), Array)
				If components Is Nothing Then
					matchFunction = Function(name As String) False
				Else
					Dim componentTable As Dictionary(Of String, String)
					Dim componentInfos = From c As Component2 In components
										 Select New ComponentInfo With {.FileName = Path.GetFileName(c.GetPathName),
																		 .ConfigurationName = c.ReferencedConfiguration}
					' Distinct compares ComponentInfo only by FileName. Two components of the same
					' file with different configurations therefore collapse to the first one, and
					' ToDictionary never meets a duplicate key.
					componentTable = componentInfos.Distinct.ToDictionary(Function(i) i.FileName, Function(i) i.ConfigurationName)
					matchFunction = Function(name As String) componentTable.ContainsKey(name)
					versionEntityFunction = Function(name As String)
												If componentTable.ContainsKey(name) Then Return componentTable(name)
												Return Nothing
											End Function
				End If
			Case swDocumentTypes_e.swDocDRAWING
				matchFunction = Function(name As String) True
			Case Else
				matchFunction = Function(name As String) False
		End Select
		Dim dependencies As Array = NativeDocument.Extension.GetDependencies(False, True, False, False, False)
		Dim documentReferences As New List(Of DocumentReferenceInfo)
		If Not dependencies Is Nothing Then
			Dim il As New ArrayList(dependencies)
			' Reads every second element starting at index 1; for example, a 4-element array gives
			' indices 1 and 3. The full string is stored, while matching uses only its file name.
			For c As Integer = 1 To il.Count - 1 Step 2
				Dim referenceFileName = Path.GetFileName(CType(il.Item(c), String))
				Dim exists = matchFunction(referenceFileName)
				Dim version = versionEntityFunction(referenceFileName)
				documentReferences.Add(New DocumentReferenceInfo(CType(il.Item(c), String), exists, version))
			Next
		End If
		Return documentReferences.ToArray
	End Function

	''' <summary>
	''' Key for grouping assembly components. Equality and hashing use FileName only, so the
	''' configuration name never affects Distinct.
	''' </summary>
	Private Structure ComponentInfo
		Public FileName As String
		Public ConfigurationName As String

		Public Overrides Function Equals(obj As Object) As Boolean
			Dim o = CType(obj, ComponentInfo)
			Return o.FileName.Equals(Me.FileName)
		End Function

		Public Overrides Function GetHashCode() As Integer
			Return Me.FileName.GetHashCode
		End Function
	End Structure

	''' <summary>
	''' Saves the first body of a named cut-list folder of a part as a new part file in the temp
	''' folder. It returns Nothing for non-parts, when the folder can't be selected, when the folder
	''' has no bodies, and when the body can't be selected.
	''' </summary>
	Public Overrides Function SaveCutListItemAsTempFile(ByVal cutListItemName As String) As System.IO.FileInfo
		Dim swDocument As ModelDoc2 = Me.NativeDocument
		If swDocument Is Nothing OrElse swDocument.GetType() <> swDocumentTypes_e.swDocPART Then Return Nothing
		Dim swSelectionManager As SelectionMgr = swDocument.SelectionManager
		If Not swDocument.Extension.SelectByID2(cutListItemName, "FTRFOLDER", 0, 0, 0, False, 0, Nothing, 0) Then Return Nothing
		' The folder selected just above is read back as the first selected object (index 1, any
		' mark). Its BodyFolder provides the bodies.
		Dim bodies As Array = CType(CType(CType(swSelectionManager.GetSelectedObject6(1, -1), Global.SolidWorks.Interop.sldworks.Feature).GetSpecificFeature2(), BodyFolder).GetBodies(), Array)
		If bodies Is Nothing OrElse bodies.Length = 0 Then Return Nothing
		If Not CType(bodies.GetValue(0), Body2).Select2(False, Nothing) Then Return Nothing
		Dim part As PartDoc = swDocument
		' GetTempFileName creates an empty file. That file is deleted and only its name is reused,
		' with the part extension.
		Dim tempTempFileName = Path.GetTempFileName
		File.Delete(tempTempFileName)
		tempTempFileName = Path.ChangeExtension(tempTempFileName, ".sldprt")
		Dim err_result As Integer
		Dim warn_result As Integer
		part.SaveToFile3(tempTempFileName, swSaveAsOptions_e.swSaveAsOptions_Silent, 1, False, String.Empty, err_result, warn_result)
		Return New FileInfo(tempTempFileName)
	End Function

	''' <summary>
	''' Uses the same walk over odd indices as GetRerefencedDoucumentInfos but returns the raw
	''' strings.
	''' </summary>
	Public Overrides Function GetReferencedDocuments() As String()
		If IsDisposed Then Throw New ObjectDisposedException(FullPath)
		Dim dependencies As Array = NativeDocument.Extension.GetDependencies(False, True, False, False, False)
		Dim referenedDocuments As New List(Of String)
		If Not dependencies Is Nothing Then
			Dim il As New ArrayList(dependencies)
			For c As Integer = 1 To il.Count - 1 Step 2
				referenedDocuments.Add(CStr(il.Item(c)))
			Next
		End If
		Return referenedDocuments.ToArray
	End Function

	''' <summary>
	''' Equations are evaluated before the rebuild so it uses current values. ForceRebuild3(False)
	''' is used when sub-assemblies are requested, and EditRebuild3 otherwise.
	''' </summary>
	Public Overrides Sub Rebuild(ByVal buildSubAssemblies As Boolean)
		If Not NativeDocument Is Nothing Then
			Dim equations As EquationMgr = NativeDocument.GetEquationMgr
			If (Not equations Is Nothing) AndAlso (equations.GetCount > 0) Then
				equations.EvaluateAll()
			End If
			If buildSubAssemblies Then
				NativeDocument.ForceRebuild3(False)
			Else
				NativeDocument.EditRebuild3()
			End If
		End If
	End Sub

	Public Overrides Sub ZoomToFit()
		If Not NativeDocument Is Nothing Then
			NativeDocument.ViewZoomtofit2()
		End If
	End Sub

	''' <summary>
	''' The base selection is updated first. The native selection then replaces the current one,
	''' because Append is False.
	''' </summary>
	Public Overrides Sub SelectById(ByVal selectionId As String, ByVal selectionTypeName As String)
		MyBase.SelectById(selectionId, selectionTypeName)
		If Not NativeDocument Is Nothing Then
			NativeDocument.Extension.SelectByID2(selectionId, selectionTypeName, 0, 0, 0, False, 0, Nothing, 0)
		End If
	End Sub
#End Region

	''' <summary>
	''' The native integer is cast straight to the enum, so LengthUnit values must match the native
	''' unit numbering. The three methods below rely on the same rule for their own enums.
	''' </summary>
	Public Overrides Function GetUnitLinear() As LengthUnit
		Dim extension = Me.NativeDocument.Extension()
		' Linear units
		Return CType(extension.GetUserPreferenceInteger(swUserPreferenceIntegerValue_e.swUnitsLinear, swUserPreferenceOption_e.swDetailingNoOptionSpecified), LengthUnit)
	End Function

	Public Overrides Function GetUnitMassPropMassLength() As LengthUnit
		Dim extension = Me.NativeDocument.Extension()
		' Mass property length units
		Return CType(extension.GetUserPreferenceInteger(swUserPreferenceIntegerValue_e.swUnitsMassPropLength, swUserPreferenceOption_e.swDetailingNoOptionSpecified), LengthUnit)
	End Function

	Public Overrides Function GetUnitMassPropMass() As MassUnit
		Dim extension = Me.NativeDocument.Extension()
		' Mass property mass units
		Return CType(extension.GetUserPreferenceInteger(swUserPreferenceIntegerValue_e.swUnitsMassPropMass, swUserPreferenceOption_e.swDetailingNoOptionSpecified), MassUnit)
	End Function

	Public Overrides Function GetUnitMassPropMassVolume() As VolumeUnit
		Dim extension = Me.NativeDocument.Extension()
		' Mass property volume units
		Return CType(extension.GetUserPreferenceInteger(swUserPreferenceIntegerValue_e.swUnitsMassPropVolume, swUserPreferenceOption_e.swDetailingNoOptionSpecified), VolumeUnit)
	End Function

#Region " GENERIC USER PREFERENCES SETTING TO SOLIDWORKS APPLICATION "

	''' <summary>
	''' The wrapper takes (preference, value, option), while the native call takes (preference,
	''' option, value). The order is swapped here and in the other setters.
	''' </summary>
	Public Overrides Function SetUserPreferenceBoolean(ByVal userPref As Integer, ByVal value As Boolean, ByVal opt As Integer) As Boolean
		Return NativeDocument.Extension.SetUserPreferenceToggle(userPref, opt, value)
	End Function

	Public Overrides Function GetUserPreferenceBoolean(ByVal userPref As Integer, ByVal opt As Integer) As Boolean
		Return NativeDocument.Extension.GetUserPreferenceToggle(userPref, opt)
	End Function

	Public Overrides Function SetUserPreferenceDouble(ByVal userPref As Integer, ByVal value As Double, ByVal opt As Integer) As Boolean
		Return NativeDocument.Extension.SetUserPreferenceDouble(userPref, opt, value)
	End Function

	Public Overrides Function GetUserPreferenceDouble(ByVal userPref As Integer, ByVal opt As Integer) As Double
		Return NativeDocument.Extension.GetUserPreferenceDouble(userPref, opt)
	End Function

	Public Overrides Function SetUserPreferenceInteger(ByVal userPref As Integer, ByVal value As Integer, ByVal opt As Integer) As Boolean
		Return NativeDocument.Extension.SetUserPreferenceInteger(userPref, opt, value)
	End Function

	Public Overrides Function GetUserPreferenceInteger(ByVal userPref As Integer, ByVal opt As Integer) As Integer
		Return NativeDocument.Extension.GetUserPreferenceInteger(userPref, opt)
	End Function

	Public Overrides Function SetUserPreferenceString(ByVal userPref As Integer, ByVal value As String, ByVal opt As Integer) As Boolean
		Return NativeDocument.Extension.SetUserPreferenceString(userPref, opt, value)
	End Function

	Public Overrides Function GetUserPreferenceString(ByVal userPref As Integer, ByVal opt As Integer) As String
		Return NativeDocument.Extension.GetUserPreferenceString(userPref, opt)
	End Function

	Public Overrides Function SetUserPreferenceTextFormat(ByVal userPref As Integer, ByVal value As SolbeLia.Interfaces.Cad.TextFormat, ByVal opt As Integer) As Boolean
		Return MyBase.SetUserPreferenceTextFormat(userPref, value, opt)
	End Function

	Public Overrides Function GetUserPreferenceTextFormat(ByVal userPref As Integer, ByVal opt As Integer) As SolbeLia.Interfaces.Cad.TextFormat
		Return MyBase.GetUserPreferenceTextFormat(userPref, opt)
	End Function

#End Region

	''' <summary>
	''' Both out arguments of IsVirtualComponent3 are discarded; only the Boolean result is
	''' returned.
	''' </summary>
	Public Overrides Function GetIsVirtual() As Boolean
		If NativeDocument Is Nothing Then Return False
		Dim arg1 As Object = Nothing
		Dim arg2 As Object = Nothing
		Return Me.NativeDocument.Extension.IsVirtualComponent3(arg1, arg2)
	End Function

	''' <summary>
	''' Maps each framework orientation to the native standard view and shows it. The empty view
	''' name makes the native call use the standard view value.
	''' </summary>
	Public Overrides Sub ShowDefaultView(ByVal orientation As DefaultView)
		If Me.NativeDocument Is Nothing Then Exit Sub
		Dim stdView As swStandardViews_e
		Select Case orientation
			Case DefaultView.Front : stdView = swStandardViews_e.swFrontView
			Case DefaultView.Back : stdView = swStandardViews_e.swBackView
			Case DefaultView.Left : stdView = swStandardViews_e.swLeftView
			Case DefaultView.Right : stdView = swStandardViews_e.swRightView
			Case DefaultView.Top : stdView = swStandardViews_e.swTopView
			Case DefaultView.Bottom : stdView = swStandardViews_e.swBottomView
			Case DefaultView.Isometric : stdView = swStandardViews_e.swIsometricView
			Case DefaultView.Dimetric : stdView = swStandardViews_e.swDimetricView
			Case DefaultView.Trimetric : stdView = swStandardViews_e.swTrimetricView
		End Select
		Me.NativeDocument.ShowNamedView2(String.Empty, stdView)
	End Sub

	Public Overrides Sub ShowNamedView(viewName As String)
		If Me.NativeDocument Is Nothing Then Exit Sub
		Me.NativeDocument.ShowNamedView2(viewName, 0)
	End Sub

	''' <summary>
	''' The native array of named view names is exposed as strings.
	''' </summary>
	Public Overrides Function GetNamedViewNames() As IEnumerable(Of String)
		Return CType(Me.NativeDocument.GetModelViewNames, Array).Cast(Of String)()
	End Function

	''' <summary>
	''' Tables are enumerated lazily over the native model, filtered by annotation type.
	''' </summary>
	Public Overrides Function CreateTableAnnotationEnumerator(ByVal annotationType As SolbeLia.ObveVik.Activities.Api.TableAnnotationType) As System.Collections.Generic.IEnumerator(Of SolbeLia.ObveVik.Activities.Api.ITableAnnotation)
		If _nativeDocument Is Nothing Then Throw New InvalidOperationException("Failed to create table enumerator: handle to native SolidWorks document is null.")
		Return New TableAnnotationEnumerator(_nativeDocument, annotationType)
	End Function

#Region " Native Event Handlers "

	' 0 - Tell SolidWorks to continue with operation, return value is ignored
	' non-zero value - Tell SolidWorks to cancel the operation
	Private Function EntityRenamedHandler(ByVal entityType As Integer, ByVal oldName As String, ByVal newName As String) As Integer
		' Mirrors native renames of configurations and features onto the wrappers and reports each
		' one with old and new names. Other entity types are ignored, and 0 lets SolidWorks
		' continue.
		Select Case CType(entityType, swNotifyEntityType_e)
			Case swNotifyEntityType_e.swNotifyConfiguration
				Dim conf = CType(Configurations(oldName), SolbeLia.Cad.Configuration)
				If Not conf Is Nothing Then
					conf.Rename(newName)
					NotifyOnNext(New EntityRenamedFeed(Me, conf, oldName, newName))
				End If
			Case swNotifyEntityType_e.swNotifyFeature
				Dim renamedFeature = FindFeature(oldName)
				If Not renamedFeature Is Nothing Then
					renamedFeature.Rename(newName)
					NotifyOnNext(New EntityRenamedFeed(Me, renamedFeature, oldName, newName))
				End If
		End Select
		Return 0
	End Function

	''' <summary>
	''' Depth-first search through Features and their ChildFeatures, returning the first feature
	''' whose name matches exactly. For example, a top-level feature named X is found before a child
	''' named X of an earlier top-level feature only if it comes first in the walk.
	''' </summary>
	Private Function FindFeature(ByVal name As String) As SolbeLia.Cad.Feature
		Dim traverseFunction As Func(Of IEnumerable(Of IFeature), IFeature) = Function(candidates As IEnumerable(Of IFeature))
																				  Dim result As IFeature = Nothing
																				  For Each f In candidates
																					  If f.Name = name Then
																						  result = f
																					  Else
																						  result = traverseFunction(f.ChildFeatures.Values)
																					  End If
																					  If Not result Is Nothing Then
																						  Exit For
																					  End If
																				  Next
																				  Return result
																			  End Function
		Return CType(traverseFunction(Features.Values), SolbeLia.Cad.Feature)
	End Function

	' 0 - Tell SolidWorks to continue with operation, the return value is ignored
	' non-zero value - Tell SolidWorks to cancel the operation
	' Note that we don't get a
	' document destroy event when the close document command is
	' canceled by returning a non-zero value from the FileCloseNotify()
	' event handler
	Private Function DocumentDestroyNotifyHandler(ByVal destroyType As Integer) As Integer
		' A destroyType of 0 means this document is closing: handlers are dropped and the
		' destroyed feed and OnClosing follow. Any other value makes the wrapper fetch the open
		' document again by FullPath and reattach only if it is still open.
		If destroyType = 0 Then
			' Destroying this document
			RemoveHandlers()
			NotifyOnNext(New DocumentDestroyedFeed(Me))
			OnClosing(EventArgs.Empty)
		Else
			' Destroying a potentially referenced document; re-install the subscriptions
			' because we are likely to become disconnected from this document
			RemoveHandlers()
			' Destroy of referenced document did not cause our document to become unreferenced, re-connect
			_nativeDocument = Nothing
			Dim swApplication As SldWorks = CType(Context, DocumentContext).SolidWorks
			_nativeDocument = swApplication.GetOpenDocument(Me.FullPath)
			If Not _nativeDocument Is Nothing Then AddHandlers()
		End If
		Return 0
	End Function

	' 0 - Tell SolidWorks to continue with operation, the Save As... dialog
	' box will continue
	' non-zero - Tell SolidWorks to cancel the operation
	Private Function FileSaveAsNotifyHandler(ByVal fileName As String) As Integer
		NotifyOnNext(New DocumentRequestSaveAsDialogFeed(Me, fileName))
		' Don't want to prevent the dialog box from continuing, so always return 0
		Return 0
	End Function


	' 0 - Tell SolidWorks to continue with operation, return value is ignored
	' non-zero value - Tell SolidWorks to cancel the operation
	Private Function FileSavePostNotifyHandler(ByVal saveType As Integer, ByVal newFileName As String) As Integer
		' A save to the current path changes nothing and raises no feed.
		If newFileName.Equals(Me.FullPath) Then
			Return 0
		End If
		Dim previousFileName = Me.FullPath
		' Save and Save As move this wrapper to the new path after the feed. The two copy kinds
		' only report the new file and keep the old path.
		Select Case CType(saveType, swFileSaveTypes_e)
			Case swFileSaveTypes_e.swFileSave
				NotifyOnNext(New DocumentSavedFeed(Me, previousFileName, newFileName))
				MyBase.SetFullPath(newFileName)
			Case swFileSaveTypes_e.swFileSaveAs
				NotifyOnNext(New DocumentSavedAsFeed(Me, previousFileName, newFileName))
				MyBase.SetFullPath(newFileName)
			Case swFileSaveTypes_e.swFileSaveAsCopy
				NotifyOnNext(New DocumentSavedAsCopyFeed(Me, previousFileName, newFileName, SaveAsCopyType.SaveCopyAndContinue))
			Case swFileSaveTypes_e.swFileSaveAsCopyAndOpen
				NotifyOnNext(New DocumentSavedAsCopyFeed(Me, previousFileName, newFileName, SaveAsCopyType.SaveCopyAndOpen))
		End Select
		Return 0
	End Function

	' 0 - Tell SolidWorks to continue with operation, this value is ignored
	' non-zero value - Tell SolidWorks to cancel the operation
	Private Function FileSavePostCancelNotifyHandler() As Integer
		NotifyOnNext(New DocumentSaveCanceledFeed(Me))
		Return 0
	End Function

	''' <summary>
	''' Reports mass, volume and surface area of the requested configuration with the document's
	''' mass-property units. A configuration that isn't active is shown first and stays shown
	''' afterwards. Drawings return Nothing.
	''' </summary>
	Public Overrides Function GetMassProperties(ByVal configurationName As String) As IMassProperties
		If Me._nativeDocument Is Nothing Then Throw New InvalidOperationException("Document is not initialized.")
		If _nativeDocument.GetType = swDocumentTypes_e.swDocDRAWING Then Return Nothing
		Dim currentConf As String = CType(_nativeDocument.ConfigurationManager.ActiveConfiguration, Global.SolidWorks.Interop.sldworks.IConfiguration).Name
		If Not currentConf = configurationName Then _nativeDocument.ShowConfiguration2(configurationName)
		' Length, mass and volume units of the mass properties
		Dim contextPreferences = _nativeDocument.GetUserPreferenceIntegerValue(swUserPreferenceIntegerValue_e.swUnitsMassPropLength)
		Dim contextPreferences1 = _nativeDocument.GetUserPreferenceIntegerValue(swUserPreferenceIntegerValue_e.swUnitsMassPropMass)
		Dim contextPreferences2 = _nativeDocument.GetUserPreferenceIntegerValue(swUserPreferenceIntegerValue_e.swUnitsMassPropVolume)
		' When no mass property object is available, zeros are returned with the same units. The
		' units are passed in the order mass, length, volume.
		Dim properties As MassProperty2 = _nativeDocument.Extension.CreateMassProperty2()
		If properties Is Nothing Then
			Return New MassProperties(0, 0, 0, contextPreferences1, contextPreferences, contextPreferences2)
		End If
		Return New MassProperties(properties.Mass, properties.Volume, properties.SurfaceArea, contextPreferences1, contextPreferences, contextPreferences2)
	End Function

	' 0 - Tell SolidWorks to continue with operation, this value is ignored
	' non-zero value - Tell SolidWorks to cancel the operation
	Private Function DocumentRebuildPostNotifyHandler() As Integer
		NotifyOnNext(New DocumentRebuildFeed(Me))
		Return 0
	End Function

#Region " Active Configuration "

	' 0 - Tell SolidWorks to continue with operation, the return value is ignored
	' non-zero value - Tell SolidWorks to cancel the operation
	Private Function ActiveConfigurationChangePostNotifyHandler() As Integer
		' The wrapper for the native active configuration is taken from Configurations, or made
		' and stored there. The previous active wrapper is disposed after the switch and before
		' the feed only when Configurations does not hold it.
		Dim previousConfiguration As IConfiguration = Me.ActiveConfiguration
		' A native result of Nothing clears the active configuration; otherwise the wrapper of
		' that name is reused or added to Configurations.
		Dim swActiveConfiguration As Global.SolidWorks.Interop.sldworks.Configuration = _nativeDocument.GetActiveConfiguration
		If (swActiveConfiguration Is Nothing) Then
			MyBase.SetActiveConfiguration(Nothing)
		Else
			Dim newConfiguration As IConfiguration
			If Configurations.ContainsKey(swActiveConfiguration.Name) Then
				newConfiguration = Configurations(swActiveConfiguration.Name)
			Else
				newConfiguration = New Configuration(Me, swActiveConfiguration.Name)
				Configurations.Add(swActiveConfiguration.Name, newConfiguration)
			End If
			MyBase.SetActiveConfiguration(newConfiguration)
		End If
		' The previous wrapper is disposed only when Configurations no longer holds that exact
		' instance under its name.
		If Not previousConfiguration Is Nothing AndAlso Not (Configurations.ContainsKey(previousConfiguration.Name) AndAlso Configurations(previousConfiguration.Name) Is previousConfiguration) Then
			previousConfiguration.Dispose()
		End If
		NotifyOnNext(New ActiveConfigurationChangedFeed(Me))
		Return 0
	End Function

#End Region


	''' <summary>
	''' Throws for non-assemblies; the native result is returned unchanged.
	''' </summary>
	Public Overrides Function ReplaceComponents(ByVal fileName As String, ByVal configurationName As String, ByVal replaceAllInstances As Boolean, ByVal reAttachMates As Boolean) As Boolean
		If Me.Type <> DocumentType.Assembly Then Throw New InvalidOperationException("Replacing components works only in assembly documents.")
		Return CType(Me.NativeDocument, AssemblyDoc).ReplaceComponents(fileName, configurationName, replaceAllInstances, reAttachMates)
	End Function

	''' <summary>
	''' Empty when there is no native model; otherwise the native PLM identifier.
	''' </summary>
	Public Overrides ReadOnly Property PLMId As String
		Get
			If Me.NativeDocument Is Nothing Then Return String.Empty
			Return Me.NativeDocument.Extension.GetPLMID
		End Get
	End Property

	''' <summary>
	''' Brings the active configuration wrapper in line with the native active configuration. A feed
	''' is raised only when the wrapper actually changes.
	''' </summary>
	Public Overrides Sub UpdateActiveConfiguration()
		Dim modelDoc As ModelDoc2 = Me.NativeDocument
		If modelDoc Is Nothing Then Exit Sub
		Dim nativeConfigurationNames As String() = modelDoc.GetConfigurationNames
		Dim nativeActiveConfiguration As Global.SolidWorks.Interop.sldworks.Configuration = modelDoc.ConfigurationManager.ActiveConfiguration
		If nativeActiveConfiguration Is Nothing Then Exit Sub
		Dim nativeActiveConfigurationName = nativeActiveConfiguration.Name
		' If the native active name isn't among the configuration names, the first name is used
		' instead.
		If Not nativeConfigurationNames.Contains(nativeActiveConfigurationName) Then
			nativeActiveConfigurationName = nativeConfigurationNames.First
		End If
		Dim currentConfiguration = Me.ActiveConfiguration
		If currentConfiguration Is Nothing OrElse currentConfiguration.Name <> nativeActiveConfigurationName Then
			If Configurations.ContainsKey(nativeActiveConfigurationName) Then
				currentConfiguration = Configurations.Item(nativeActiveConfigurationName)
			Else
				currentConfiguration = New Configuration(Me, nativeActiveConfigurationName)
				Configurations.Add(nativeActiveConfigurationName, currentConfiguration)
			End If
			MyBase.SetActiveConfiguration(currentConfiguration)
			NotifyOnNext(New ActiveConfigurationChangedFeed(Me))
		End If
	End Sub

#End Region

	''' <summary>
	''' Forwarded only when a native model exists; the flag also covers assembly components.
	''' </summary>
	Public Overrides Sub UpgradeCustomProperties(upgradeAssemblyComponents As Boolean)
		If Not _nativeDocument Is Nothing Then
			_nativeDocument.Extension.UpgradeLegacyCustomProperties(upgradeAssemblyComponents)
		End If
	End Sub

	''' <summary>
	''' Iterator over the revision rows of every sheet of a drawing. Non-drawings yield nothing, and
	''' the native calls run only as the caller enumerates.
	''' </summary>
	Public Overrides Iterator Function ReadRevisions() As IEnumerable(Of RevisionInfo)
		If _nativeDocument Is Nothing OrElse _nativeDocument.GetType() <> swDocumentTypes_e.swDocDRAWING Then Return
		Dim drawing As DrawingDoc = CType(_nativeDocument, DrawingDoc)
		' Sheets are visited in native order, and sheets without a revision table are skipped.
		For Each sheetName As String In CType(drawing.GetSheetNames, Array).Cast(Of String)
			Dim revisionTable As RevisionTableAnnotation = drawing.Sheet(sheetName).RevisionTable
			If revisionTable Is Nothing Then Continue For
			Dim table As Global.SolidWorks.Interop.sldworks.TableAnnotation = CType(revisionTable, Global.SolidWorks.Interop.sldworks.TableAnnotation)
			Dim rowCount As Integer = table.RowCount
			Dim columnCount As Integer = table.ColumnCount
			Dim rows As IEnumerable(Of Integer)
			' Skip the header row, at the top or at the bottom of the table
			If table.GetHeaderStyle() = 1 Then
				' With the header at the top, rows 1 to rowCount-1 are read in order; for example,
				' 4 rows give 1, 2, 3.
				rows = Enumerable.Range(1, rowCount - 1)
			Else
				' Otherwise the header is taken to be the last row, and the remaining rows are
				' read bottom-up; for example, 4 rows give 2, 1, 0.
				rows = Enumerable.Range(0, rowCount - 1).Reverse
			End If
			For Each row In rows
				Dim revision As New RevisionInfo
				For column As Integer = 0 To columnCount - 1
					Dim text As String = table.Text2(row, column, False)
					Dim columnProperty As Object = Nothing
					Dim columnPropertyType As Integer
					' Each column type code fills one RevisionInfo field from that cell's text.
					' Columns of any other type are ignored.
					Select Case table.GetColumnType3(column, False, columnProperty, columnPropertyType)
						Case 304
							revision.DateCreated = text
						Case 303
							revision.Description = text
						Case 302
							revision.Name = text
						Case 305
							revision.UserName = text
					End Select
				Next
				Yield revision
			Next
		Next
	End Function

End Class
End Namespace
