' Wraps one live SolidWorks model as a DocumentHolder: it listens to the model's notifications and
' rebuilds the feature map from the model tree. AddHandlers picks the part, assembly or drawing
' interface from the model's type and attaches handlers for destroy, rebuild, active-configuration
' change, save and rename. RemoveHandlers detaches the same set. The handlers raise the base
' class's events or run Invalidate at idle dispatcher priority. UpdateFeatures fills Features with
' fixed pseudo-features, an Attributes entry and one holder per recognised tree feature, each
' built by OnlineFeatureHolder.CreateFeatureInfo. It also clears the component cache that
' GetComponentRepresentedBy fills lazily.
Imports SolbeLia.Interfaces
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolbeLia.SolidWorks.Services
Imports SolbeLia.Library.Diagnostics


Namespace Online

  Public Class OnlineDocumentHolder
    Inherits DocumentHolder

#Region "Fields"

    ''' <summary>
    ''' The live model; it is set to Nothing by the destroy notification and by Dispose, after which
    ''' every member that reads Document fails.
    ''' </summary>
    Private _document As ModelDoc2
    ''' <summary>
    ''' Starts as the constructor's full path and is compared against the saved name on each Save As
    ''' to detect a rename.
    ''' </summary>
    Private _lastFileName As String = String.Empty

    ' This is a special FeatureHolder for custom properties.
    Private _customPropertiesFeatureHolder As FeatureHolder = Nothing

    ''' <summary>
    ''' Cache of the active configuration's top-level child components; Nothing means not yet read,
    ''' or discarded by UpdateFeatures.
    ''' </summary>
    Private _components As ArrayList = Nothing

#End Region

#Region "Constructors, destructors, and related"

    ''' <summary>
    ''' Only stores the model and the starting file name; notification handlers are attached
    ''' separately through AddHandlers.
    ''' </summary>
    Friend Sub New(ByVal dataAdapter As DocumentDataAdapter, ByVal fullPath As String, ByVal document As ModelDoc2)
      MyBase.New(dataAdapter, fullPath)

      _document = document
      _lastFileName = MyBase.FullPath

    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' Only configuration renames are forwarded; renames of any other entity type are ignored.
    ''' </summary>
    Private Function EntityRenamedHandler(ByVal notifyEntityType As Integer, ByVal oldName As String, ByVal newName As String) As Integer

      If CType(notifyEntityType, swNotifyEntityType_e) = swNotifyEntityType_e.swNotifyConfiguration Then

        ' The configuration is identified by its old name, since that is the name listeners still
        ' know it by.
        Dim value As New ConfigurationInfo(oldName)
        OnEntityRenamed(New EntityRenamedEventArgs(Me.Info, EntityType.Configuration, value, oldName, newName))
      End If

    End Function

    ''' <summary>
    ''' RemoveHandlers runs first because it returns early once _document is Nothing, and
    ''' GetDocumentInfo reads Document, so both must precede clearing the field.
    ''' </summary>
    Private Function DocumentDestroyNotifyHandler() As Integer

      RemoveHandlers()

      OnDocumentDestroyed(New DocumentDestroyedEventArgs(GetDocumentInfo))

      _document = Nothing

    End Function

    Private Function DocumentRebuildPostNotifyHandler() As Integer

      ' The rebuild-process has just finished. We can only update the document
      ' information, if our own document is not busy. We check each feature of the
      ' document, if any is busy.
      Dim featureHolders As FeatureHolder() = Me.Features.Values.ToArray()
      ' Only the document's root-level holders are checked, not their child features. The query is
      ' never Nothing, and Count enumerates it each time it is read.
      Dim busyFeatureHolders = From fh In featureHolders _
        Where fh.IsBusy _
        Select fh
      If (Not busyFeatureHolders Is Nothing) AndAlso (busyFeatureHolders.Count > 0) Then
        ' At least one feature holder is doing something...
        Return 0
      Else
        ' Dispatcher.Invoke is synchronous: the notification returns only after Invalidate has run
        ' at ContextIdle priority.
        Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.ContextIdle, New Action(AddressOf Me.Invalidate))
      End If

    End Function

    ''' <summary>
    ''' Unlike the rebuild handler, this handler does not check for busy feature holders before
    ''' invalidating.
    ''' </summary>
    Private Function ActiveConfigurationChangePostNotifyHandler() As Integer
      Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.ContextIdle, New Action(AddressOf Me.Invalidate))
    End Function

    ''' <summary>
    ''' Only Save As to a new name counts as a rename. The event args capture the old LastFileName
    ''' before it is overwritten. Example: LastFileName C:\a.SLDPRT, Save As C:\b.SLDPRT gives args
    ''' (a, b), then LastFileName and FullPath both become b. The string comparison is
    ''' case-sensitive, so a change of case alone also raises the event.
    ''' </summary>
    Private Function FileSavePostNotifyHandler(ByVal saveType As Integer, ByVal savedFileName As String) As Integer
      If saveType = swFileSaveType_e.swFileSaveAs Then
        If Not savedFileName.Equals(LastFileName) Then
          Dim eventArgs As New DocumentNameChangedEventArgs(Me, LastFileName, savedFileName)
          LastFileName = savedFileName

          SetFullPath(savedFileName)

          OnDocumentNameChanged(eventArgs)
        End If
      End If
    End Function

#End Region

#Region "Properties"

    Friend ReadOnly Property Document() As ModelDoc2
      Get
        Return _document
      End Get
    End Property

    Public Property LastFileName() As String
      Get
        Return _lastFileName
      End Get
      Protected Set(ByVal value As String)
        _lastFileName = value
      End Set
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' The path returned by GetPathName is discarded; the call is made only so that a disconnected
    ''' model makes it throw.
    ''' </summary>
    Public Overrides Sub VerifyConnectionStatus()
      'Call the base class version first, which will throw an
      'exception if the app is busy.
      MyBase.VerifyConnectionStatus()

      'This will throw an exception if the Document is not connected.
      Dim pathName As String = Document.GetPathName()
    End Sub

#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' The HandlersAttached guard stops a second call from subscribing twice. Drawings get no
    ''' configuration-change handler. Any other document type attaches nothing here but still
    ''' reaches the base call.
    ''' </summary>
    Protected Friend Overrides Sub AddHandlers()

      Dim userCookie As Integer

      'Do not add a SaveNotify or a ClosePreNotify that alters anything!
      If _document Is Nothing OrElse HandlersAttached Then Return
      ' This is ModelDoc2.GetType, which returns the swDocumentTypes_e value of the model, not the
      ' .NET runtime type.
      Select Case _document.GetType
        Case swDocumentTypes_e.swDocPART
          Dim part As PartDoc = DirectCast(_document, PartDoc)
          AddHandler part.DestroyNotify, AddressOf DocumentDestroyNotifyHandler
          AddHandler part.RegenPostNotify, AddressOf DocumentRebuildPostNotifyHandler
          AddHandler part.ActiveConfigChangePostNotify, AddressOf ActiveConfigurationChangePostNotifyHandler
          AddHandler part.FileSavePostNotify, AddressOf FileSavePostNotifyHandler
          AddHandler part.RenameItemNotify, AddressOf EntityRenamedHandler
        Case swDocumentTypes_e.swDocASSEMBLY
          Dim assembly As AssemblyDoc = DirectCast(_document, AssemblyDoc)
          AddHandler assembly.DestroyNotify, AddressOf DocumentDestroyNotifyHandler
          AddHandler assembly.RegenPostNotify, AddressOf DocumentRebuildPostNotifyHandler
          AddHandler assembly.ActiveConfigChangePostNotify, AddressOf ActiveConfigurationChangePostNotifyHandler
          AddHandler assembly.FileSavePostNotify, AddressOf FileSavePostNotifyHandler
          AddHandler assembly.RenameItemNotify, AddressOf EntityRenamedHandler
        Case swDocumentTypes_e.swDocDRAWING
          Dim drawing As DrawingDoc = DirectCast(_document, DrawingDoc)
          AddHandler drawing.DestroyNotify, AddressOf DocumentDestroyNotifyHandler
          AddHandler drawing.RegenPostNotify, AddressOf DocumentRebuildPostNotifyHandler
          AddHandler drawing.FileSavePostNotify, AddressOf FileSavePostNotifyHandler
          AddHandler drawing.RenameItemNotify, AddressOf EntityRenamedHandler
      End Select
      MyBase.AddHandlers()

    End Sub

    ''' <summary>
    ''' Must mirror AddHandlers event for event; a handler left attached would keep firing into a
    ''' detached holder.
    ''' </summary>
    Protected Friend Overrides Sub RemoveHandlers()
      Dim userCookie As Integer
      If _document Is Nothing OrElse Not HandlersAttached Then Return
      Select Case _document.GetType
        Case swDocumentTypes_e.swDocPART
          Dim part As PartDoc = DirectCast(_document, PartDoc)
          RemoveHandler part.DestroyNotify, AddressOf DocumentDestroyNotifyHandler
          RemoveHandler part.RegenPostNotify, AddressOf DocumentRebuildPostNotifyHandler
          RemoveHandler part.ActiveConfigChangePostNotify, AddressOf ActiveConfigurationChangePostNotifyHandler
          RemoveHandler part.FileSavePostNotify, AddressOf FileSavePostNotifyHandler
          RemoveHandler part.RenameItemNotify, AddressOf EntityRenamedHandler
        Case swDocumentTypes_e.swDocASSEMBLY
          Dim assembly As AssemblyDoc = DirectCast(_document, AssemblyDoc)
          RemoveHandler assembly.DestroyNotify, AddressOf DocumentDestroyNotifyHandler
          RemoveHandler assembly.RegenPostNotify, AddressOf DocumentRebuildPostNotifyHandler
          RemoveHandler assembly.ActiveConfigChangePostNotify, AddressOf ActiveConfigurationChangePostNotifyHandler
          RemoveHandler assembly.FileSavePostNotify, AddressOf FileSavePostNotifyHandler
          RemoveHandler assembly.RenameItemNotify, AddressOf EntityRenamedHandler
        Case swDocumentTypes_e.swDocDRAWING
          Dim drawing As DrawingDoc = DirectCast(_document, DrawingDoc)
          RemoveHandler drawing.DestroyNotify, AddressOf DocumentDestroyNotifyHandler
          RemoveHandler drawing.RegenPostNotify, AddressOf DocumentRebuildPostNotifyHandler
          RemoveHandler drawing.FileSavePostNotify, AddressOf FileSavePostNotifyHandler
          RemoveHandler drawing.RenameItemNotify, AddressOf EntityRenamedHandler
      End Select
      MyBase.RemoveHandlers()

    End Sub

    ''' <summary>
    ''' Builds the document identity from the live model. The path falls back to the title for an
    ''' unsaved model. The active configuration name is empty when there is none. A matching
    ''' extension is appended if the path has none. Example: an unsaved part titled Part1 gives ""
    ''' from GetPathName, then Part1, then Part1.SLDPRT. For swDocNONE and unmatched types extName
    ''' stays empty, so nothing is appended.
    ''' </summary>
    Protected Overrides Function GetDocumentInfo() As IDocumentInfo
      Dim documentPath As String = Document.GetPathName
      If documentPath.Equals(String.Empty) Then documentPath = Document.GetTitle()

      Dim newConfig As Configuration = Document.GetActiveConfiguration
      Dim configName As String = String.Empty

      If Not newConfig Is Nothing Then
        configName = newConfig.Name
      End If

      Dim docType As DocumentType
      Dim extName As String = String.Empty
      Select Case Document.GetType()
        Case swDocumentTypes_e.swDocASSEMBLY
          docType = DocumentType.Assembly
          extName = ".SLDASM"
        Case swDocumentTypes_e.swDocDRAWING
          docType = DocumentType.Drawing
          extName = ".SLDDRW"
        Case swDocumentTypes_e.swDocNONE
          docType = DocumentType.Unknown
        Case swDocumentTypes_e.swDocPART
          docType = DocumentType.Part
          extName = ".SLDPRT"
        Case Else

      End Select

      'Check for no extension (happens for a template file that has not been saved)
      If System.IO.Path.GetExtension(documentPath).Equals(String.Empty) Then
        documentPath &= extName
      End If

      Return New DocumentInfo(documentPath, docType, configName)
    End Function

    ''' <summary>
    ''' Rebuilds the root-level feature map from the model tree. Info is refreshed first, so every
    ''' new FeatureInfo carries the current path and configuration. The base call runs before any
    ''' entry is added.
    ''' </summary>
    Protected Overrides Sub UpdateFeatures()
      MyBase.UpdateFeatures()
      ' Dropping the cache makes the next GetComponentRepresentedBy reread the children after this
      ' update.
      _components = Nothing

      Trace.WriteLine(String.Format("*** Updating features of {0} ***", Me.FileName))

      StructuredTraceSource.Instance.Enter()

      Dim BallInTheFirstFeature As Boolean
      Dim feature As Feature

      Dim documentInfo As IDocumentInfo

      Dim featureName As String

      Dim newFeatureInfo As IFeatureInfo
      Dim newFeatureHolder As FeatureHolder

      documentInfo = Me.GetDocumentInfo()
      Me.Info = documentInfo

      newFeatureInfo = Nothing
      newFeatureHolder = Nothing

      ' -- This is a special object for custom properties --
      newFeatureInfo = New FeatureInfo("CustomProperties", Nothing, FeatureType.CustomProperties, Nothing, documentInfo, False)
      ' The custom-properties holder is reused across updates unless it was disposed; the material
      ' and summary-info holders are recreated on every call.
      If _customPropertiesFeatureHolder Is Nothing OrElse _
         (_customPropertiesFeatureHolder.IsDisposed) Then
        _customPropertiesFeatureHolder = OnlineFeatureHolder.CreateFeatureInfo(newFeatureInfo, Me, Nothing, Nothing)
      End If
      Me.Features.Add(newFeatureInfo, _customPropertiesFeatureHolder)

      ' --- Material Data ---
      newFeatureInfo = New FeatureInfo("ObveVikMaterialData", Nothing, FeatureType.Material, Nothing, documentInfo, False)
      newFeatureHolder = OnlineFeatureHolder.CreateFeatureInfo(newFeatureInfo, Me, Nothing, Nothing)
      Me.Features.Add(newFeatureInfo, newFeatureHolder)

      ' --- Summary Info ---
      newFeatureInfo = New FeatureInfo("SummaryInfo", Nothing, FeatureType.SummaryInfo, Nothing, documentInfo, False)
      newFeatureHolder = OnlineFeatureHolder.CreateFeatureInfo(newFeatureInfo, Me, Nothing, Nothing)
      Me.Features.Add(newFeatureInfo, newFeatureHolder)

      'Define these outside the loop to avoid thrashing the stack:
      Dim firstFeatureName As String = String.Empty
      Dim currentFeatureType As FeatureType
      Dim featureTypeName As String

      'NOTE: By creating an IFeatureInfo object with a null ParentFeature reference, we
      ' are asserting that the feature is a root-level feature.

      ' Gather the appropriate feature name based on the doc type
      Select Case Document.GetType()
        ' The tree feature type name that anchors the Attributes entry when no feature carries the
        ' attribute definition.
        Case Is = swDocumentTypes_e.swDocDRAWING

          firstFeatureName = "DetailCabinet"

        Case Else

          firstFeatureName = "OriginProfileFeature"

      End Select

      'Add the parts and assemblies
      feature = Document.FirstFeature()
      ' Once set, the flag stays True for every later feature in the walk. Each later feature
      ' therefore builds an Attributes holder, but a holder is only added when Features has no
      ' matching key yet.
      BallInTheFirstFeature = False
      While Not feature Is Nothing

        featureName = feature.Name
        featureTypeName = feature.GetTypeName2()
        If Not BallInTheFirstFeature Then
          ' The feature is viewed as an Entity and searched for the adapter's attribute
          ' definition, instance 0.
          If Not DirectCast(feature, Entity).FindAttribute(DocumentDataAdapter.AttributeDefinition, 0) Is Nothing Then
            BallInTheFirstFeature = True
          End If
        End If

        If BallInTheFirstFeature Or (firstFeatureName = featureTypeName) Then
          BallInTheFirstFeature = True

          newFeatureInfo = New FeatureInfo("Attributes", Nothing, FeatureType.Attribute, Nothing, documentInfo, False)
          newFeatureHolder = OnlineFeatureHolder.CreateFeatureInfo(newFeatureInfo, Me, Nothing, feature)
          If Not Me.Features.ContainsKey(newFeatureInfo) Then
            Me.Features.Add(newFeatureInfo, newFeatureHolder)
          End If
        End If

        ' Features whose type name maps to Unknown get no holder, but the walk continues past
        ' them.
        currentFeatureType = FeatureTypeConverter.GetFeatureType(featureTypeName)

        If currentFeatureType <> FeatureType.Unknown Then

          Dim nativeIdentifier As NativeIdentifier = Nothing
          Dim componentSuppressed As Boolean = False


          ' -- Persist Reference --
          Dim persistReferenceValue As Array
          ' The persistent reference is kept as the feature's native identifier; when none is
          ' returned the identifier stays Nothing.
          persistReferenceValue = Document.Extension.GetPersistReference3(feature)
          If Not (persistReferenceValue Is Nothing) Then
            nativeIdentifier = New NativeIdentifier(persistReferenceValue)
          End If


          ' -- Check for suppression of a component --
          Dim featureSpecific As Object = feature.GetSpecificFeature2()
          featureSpecific = feature.GetSpecificFeature2()
          Dim componentObject As Component2 = TryCast(featureSpecific, Component2)
          ' A component feature reports its own suppression state directly; other features may
          ' still name a component in an assembly.
          If Not componentObject Is Nothing Then
            ' This is a component feature.
            componentSuppressed = componentObject.IsSuppressed

          Else
            ' This could be a parent feature of a suppressed 
            ' component. Check for a component!
            If Document.GetType() = swDocumentTypes_e.swDocASSEMBLY Then
              ' Any failure of the name lookup is only traced, leaving componentSuppressed False
              ' for this feature.
              Dim assembly As AssemblyDoc = DirectCast(Document, AssemblyDoc)
              Try

                ' [Do not query the component based on the current selection after the notify.
                '  Marshalling _is_ possible, but fails on some systems! Query the component based
                '  on name. However, if two components are built with the same name, the same
                '  component is suppressed twice and the other one not at all!]
                componentObject = assembly.GetComponentByName(featureName)

                If Not componentObject Is Nothing Then
                  componentSuppressed = componentObject.IsSuppressed
                End If

              Catch ex As Exception
                Trace.WriteLine("Could not get component in UpdateFeatures(). Component name: " & featureName & " Message: " & vbCrLf & ex.Message)
              End Try
            End If


          End If

          newFeatureInfo = New FeatureInfo(featureName, nativeIdentifier, currentFeatureType, Nothing, documentInfo, componentSuppressed)
          newFeatureHolder = OnlineFeatureHolder.CreateFeatureInfo(newFeatureInfo, Me, Nothing, feature)

          ' On a duplicate key the first holder is kept and the new one is dropped after tracing.
          If Me.Features.ContainsKey(newFeatureInfo) Then
            StructuredTraceSource.Instance.TraceInformation(String.Format("Feature already exists: {0}", newFeatureInfo))
          Else
            Me.Features.Add(newFeatureInfo, newFeatureHolder)
          End If

        End If


        feature = feature.GetNextFeature()
      End While

      ' With 5.6 a second execution of this method in an OnlineDocumentHolder-process
      ' seems to leave out certain features. This might be due to the fact, that the
      ' IFeature is obsolete and does not correctly return null for a non-existing 
      ' FirstFeature!
      Trace.WriteLine(String.Format("*** Finished updating features of {0} ***", Me.FileName))

      StructuredTraceSource.Instance.Leave()

    End Sub

    ''' <summary>
    ''' Appends one ConfigurationInfo per configuration name to whatever the base collection holds;
    ''' when the model returns no name array, the base collection is returned unchanged.
    ''' </summary>
    Public Overrides Function GetConfigurations() As ConfigurationInfoCollection
      Dim collection As ConfigurationInfoCollection = MyBase.GetConfigurations
      Dim configs As Array = Document.GetConfigurationNames()
      Dim configList As ArrayList

      If Not configs Is Nothing Then

        configList = New ArrayList(configs)

        Dim configName As String
        For Each configName In configList

          collection.Add(New ConfigurationInfo(configName))

        Next

      End If

      Return collection
    End Function

    ''' <summary>
    ''' Finds the child component whose Name2 equals the feature's name, using a case-sensitive
    ''' comparison. It returns Nothing when nothing matches or the children could not be read. Only
    ''' the root component's direct children are searched.
    ''' </summary>
    Friend Function GetComponentRepresentedBy(ByVal componentFeature As ComponentFeatureHolder) As Component2
      Dim configuration As Configuration
      Dim doc As ModelDoc2
      Dim rootComponent As Component2
      Debug.Print("*** Getting component of " & componentFeature.Info.Name & "@" & Me.FileName & " ***")
      ' The child list is read from the active configuration's root component and is only
      ' filled while _components is Nothing. UpdateFeatures clears it, so the components of a
      ' feature update are seen.
      If _components Is Nothing Then
        doc = Document
        configuration = doc.GetActiveConfiguration
        rootComponent = configuration.GetRootComponent3(True)

        Try
          ' The cache is assigned before DoEvents, so a reentrant call made while messages are
          ' pumped already sees the list. If GetChildren throws, the field stays Nothing and the
          ' next call tries again.
          _components = New ArrayList(CType(rootComponent.GetChildren(), ICollection))

          Debug.Print("*** Doing Events for " & componentFeature.Info.Name & "@" & Me.FileName & " ***")
          ' DoEvents processes pending window messages, so notification handlers of this holder
          ' may run before the search below.
          System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
          System.Console.WriteLine(ex.ToString)
        End Try

      End If


      If Not _components Is Nothing Then
        Dim component As Component2
        For Each component In _components

          If component.Name2.Equals(componentFeature.Info.Name) Then
            Return component
          End If

        Next
      End If

    End Function

#End Region

#Region "Disposing"

    ''' <summary>
    ''' The base dispose runs first; afterwards this holder no longer references the model or the
    ''' custom-properties holder.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      MyBase.Dispose(disposing)

      _customPropertiesFeatureHolder = Nothing
      _document = Nothing

    End Sub


#End Region

#Region "Overrides"

    ''' <summary>
    ''' The model wrapper's hash code is appended so that holders with the same base text can be
    ''' told apart in traces.
    ''' </summary>
    Public Overrides Function ToString() As String
      Dim result As String = MyBase.ToString()

      If Not Me._document Is Nothing Then
        result &= String.Format("({0})", Me._document.GetHashCode())
      End If

      Return result
    End Function

    ''' <summary>
    ''' Returns an empty string when the model has no active configuration.
    ''' </summary>
    Public Overrides ReadOnly Property ActiveConfiguration() As String
      Get
        Dim configuration As Configuration
        Dim name As String = String.Empty

        'NOTE: If current addin used, the returned object fails and Document.ConfigurationManager.ActiveConfiguration throws an error!
        configuration = Document.GetActiveConfiguration

        If Not configuration Is Nothing Then
          name = configuration.Name
        End If

        Return name
      End Get
    End Property

    ''' <summary>
    ''' Same mapping as GetDocumentInfo, except that every unlisted model type yields Unknown.
    ''' </summary>
    Public Overrides ReadOnly Property Type() As DocumentType
      Get
        'Determine document document type
        Select Case Document.GetType()

          Case swDocumentTypes_e.swDocPART

            Return DocumentType.Part

          Case swDocumentTypes_e.swDocASSEMBLY

            Return DocumentType.Assembly

          Case swDocumentTypes_e.swDocDRAWING

            Return DocumentType.Drawing

          Case Else

            Return DocumentType.Unknown

        End Select

      End Get
    End Property

#End Region

  End Class

End Namespace
