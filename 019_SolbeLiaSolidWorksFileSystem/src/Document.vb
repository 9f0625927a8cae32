' Wraps one CAD file opened through the SolidWorks Document Manager interop and presents it as a
' Cad.Document, with configurations, a feature tree, references, properties, previews and
' revisions. The native handle in _document is the shared state. The constructor opens it
' read-only, NativeDocument reopens it read-only on demand, OpenConnection switches its mode, and
' CloseConnection and Dispose release it. Read fills the configurations and the feature tree, then
' always closes the handle. Members that use _document directly return defaults while it is
' closed, whereas members that go through NativeDocument reopen it first.
Imports System.IO

Imports SolbeLia.Cad
Imports SolbeLia.Library.Common
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.SolidWorks.Common
Imports SolbeLia.Interfaces.Application

Imports System.Runtime.InteropServices
Imports System.Xml


Public Class Document
    Inherits Cad.Document

    ''' <summary>
    ''' Nothing means the connection is closed, which is what ConnectionIsOpen reports. It is set by
    ''' OpenConnection or the Friend constructor, and cleared by CloseConnection and Dispose, which
    ''' call CloseDoc first.
    ''' </summary>
    Private _document As Global.SolidWorks.Interop.swdocumentmgr.ISwDMDocument19
    ''' <summary>
    ''' Holds the mode last requested by OpenConnection, which compares it with the new request to
    ''' decide whether the open handle can be reused. The Friend constructor sets it to True.
    ''' </summary>
    Private _isReadOnly As Boolean = False
    ''' <summary>
    ''' Nothing means not yet determined. IsSheetMetal and IsWeldment fill both flags through
    ''' UpdatePartType, and ReadFeatures may set one of them to True earlier.
    ''' </summary>
    Private _isSheetMetal As Boolean?
    Private _isWeldment As Boolean?

    ''' <summary>
    ''' Runs both reads under one connection and closes it in Finally, so the native document is
    ''' closed after Read even if it was open before. Errors are logged with the file name and
    ''' swallowed, and Me is returned in every case, so the result cannot tell a partial read from a
    ''' full one.
    ''' </summary>
    Public Overrides Function Read(cancellationToken As Threading.CancellationToken) As IDocument
        Try

            If cancellationToken.IsCancellationRequested Then
                Return Me
            End If
            ' Evaluating NativeDocument already opens a read-only handle when none is open, so an
            ' existing handle is kept in whatever mode it has. The explicit call runs only if no
            ' handle exists after that.
            If Me.NativeDocument Is Nothing Then OpenConnection(True)
            ReadConfigurations(cancellationToken)
            If Me.NativeDocument Is Nothing Then OpenConnection(True)
            ' The callback returns True once cancellation is requested, which makes ReadFeatures
            ' stop right after the feature it has just created.
            ReadFeatures(Function(f) cancellationToken.IsCancellationRequested, cancellationToken)

        Catch ex As Exception
            Trace.TraceError("Error reading document {0}: {1}", FileName, ex.Message)
        Finally
            CloseConnection()
        End Try
        Return Me
    End Function

    ''' <summary>
    ''' A configuration with an empty name is added first for every document type, and drawings get
    ''' only that one. For parts and assemblies, one configuration per native name follows, and the
    ''' one whose name equals the native active name is made active in the base class. Cancellation
    ''' stops between names and keeps the configurations added so far.
    ''' </summary>
    Private Sub ReadConfigurations(ByVal cancellationToken As Threading.CancellationToken)
        Dim c As Configuration
        c = New Configuration(Me, String.Empty)
        Configurations.Add(c.Name, c)

        If Type <> DocumentType.Drawing Then
            Dim cfgArr As Array = CType(NativeDocument.ConfigurationManager.GetConfigurationNames(), System.Array)
            If cfgArr IsNot Nothing Then
                Dim cfgArrList As ArrayList = New ArrayList(cfgArr)
                For Each cfg As String In cfgArrList
                    If cancellationToken.IsCancellationRequested Then Return
                    c = New Configuration(Me, cfg)
                    Configurations.Add(c.Name, c)
                    If NativeDocument.ConfigurationManager.GetActiveConfigurationName() = cfg Then
                        MyBase.SetActiveConfiguration(c)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the type of the first weldment or sheet-metal item; other item types are
    ''' skipped. An array with neither gives Nothing. An item that throws on cast or read makes
    ''' the whole result Weldment.
    ''' </summary>
    Private Function GetCutListType(cutlistarr As Array) As Global.SolidWorks.Interop.swdocumentmgr.swDMCutListType_e?
        For Each o As Object In cutlistarr
            Try
                Select Case (CType(o, Global.SolidWorks.Interop.swdocumentmgr.ISwDMCutListItem4).CutlistType)
                    Case Global.SolidWorks.Interop.swdocumentmgr.swDMCutListType_e.swDMCutListType_Weldment
                        Return Global.SolidWorks.Interop.swdocumentmgr.swDMCutListType_e.swDMCutListType_Weldment
                    Case Global.SolidWorks.Interop.swdocumentmgr.swDMCutListType_e.swDMCutListType_Sheetmetal
                        Return Global.SolidWorks.Interop.swdocumentmgr.swDMCutListType_e.swDMCutListType_Sheetmetal
                    Case Else

                End Select

            Catch ex As Exception
                Trace.WriteLine(ex)
                Return Global.SolidWorks.Interop.swdocumentmgr.swDMCutListType_e.swDMCutListType_Weldment
            End Try

        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Builds the feature list in a fixed order and passes each new feature to featureCallback; a
    ''' True result ends the read at once and keeps what was registered so far. Custom properties,
    ''' summary info and settings come first for every type. After them, drawings add sheets, parts
    ''' add cut-list structures and mass data, and assemblies add mass data only.
    ''' </summary>
    Private Sub ReadFeatures(
        ByVal featureCallback As Func(Of SolbeLia.Interfaces.Cad.IFeature, Boolean),
        ByVal cancellationToken As Threading.CancellationToken
        )
        Dim features As New List(Of IFeature)
        Dim f As IFeature

        f = CreateFeature(Nothing, FeatureType.CustomProperties, Nothing)
        If featureCallback IsNot Nothing AndAlso featureCallback(f) Then Return
        f = CreateFeature(f, FeatureType.SummaryInfo, Nothing)
        If featureCallback IsNot Nothing AndAlso featureCallback(f) Then Return
        f = CreateFeature(f, FeatureType.Settings, Nothing)
        If featureCallback IsNot Nothing AndAlso featureCallback(f) Then Return

        If Type = DocumentType.Drawing Then
            ' A drawing that returns no sheet array gets only the three document-level features.
            Dim sheetArr As Array = CType(NativeDocument.GetSheets(), System.Array)
            If sheetArr IsNot Nothing Then
                Dim viewArr As Array = CType(NativeDocument.GetViews(), System.Array)
                Dim viewArrList As ArrayList = If(viewArr IsNot Nothing, New ArrayList(viewArr), New ArrayList())
                Dim sheetArrList As ArrayList = New ArrayList(sheetArr)
                For Each nativesheet As Global.SolidWorks.Interop.swdocumentmgr.ISwDMSheet3 In sheetArrList
                    If cancellationToken.IsCancellationRequested Then Return
                    ' Creates one Sheet feature per native sheet, in the order the document lists
                    ' them, with cancellation checked before each one.
                    f = CreateFeature(f, FeatureType.Sheet, nativesheet)
                    If featureCallback IsNot Nothing AndAlso featureCallback(f) Then
                        Return
                    End If
                Next
            End If
        ElseIf Type = DocumentType.Part Then
            ' The CutListItems container and MassProperties are created back to back, so the
            ' callback sees only the MassProperties feature; a stop there still leaves both
            ' registered.
            f = CreateFeature(f, FeatureType.CutListItems, Nothing)
            f = CreateFeature(f, FeatureType.MassProperties, Nothing)
            If (featureCallback IsNot Nothing AndAlso featureCallback(f)) Then Return

            ' Keeps the container so that the first loop attaches every item under it rather than
            ' under the previously created item.
            Dim featureCutListItems As IFeature = f
            Dim cutlistArr As Array = TryCast(NativeDocument.GetCutListItems2(), System.Array)
            If cutlistArr IsNot Nothing AndAlso cutlistArr.Length > 0 Then
                ' The result sets only one flag to True and leaves the other Nothing, so reading
                ' the other one later runs UpdatePartType, which recomputes both. A Nothing result
                ' makes each comparison Nothing, which If treats as False, so neither flag
                ' changes. Example: a weldment part leaves _isSheetMetal at Nothing until
                ' IsSheetMetal is read.
                Dim cutlistType As Global.SolidWorks.Interop.swdocumentmgr.swDMCutListType_e? = GetCutListType(cutlistArr)
                If cutlistType = Global.SolidWorks.Interop.swdocumentmgr.swDMCutListType_e.swDMCutListType_Weldment Then
                    _isWeldment = True
                ElseIf cutlistType = Global.SolidWorks.Interop.swdocumentmgr.swDMCutListType_e.swDMCutListType_Sheetmetal Then
                    _isSheetMetal = True
                End If
                ' First pass: each cut-list item becomes a child of the container, and
                ' CreateChildFeature also gives it its own CustomProperties child.
                For Each item As Global.SolidWorks.Interop.swdocumentmgr.ISwDMCutListItem2 In cutlistArr
                    f = CreateChildFeature(f, FeatureType.CutListItem, CType(featureCutListItems, Feature), item)
                    If featureCallback IsNot Nothing AndAlso featureCallback(f) Then Return
                Next

                ' Second pass: every item is registered again as a top-level CutListItem, and a
                ' CustomProperties child is attached to that new feature, which is why
                ' featureCutListItems moves to it. Each item therefore appears twice, once under
                ' the container and once at the top level.
                For Each cutListItem As Global.SolidWorks.Interop.swdocumentmgr.ISwDMCutListItem2 In cutlistArr
                    f = CreateFeature(Nothing, FeatureType.CutListItem, cutListItem)
                    If featureCallback IsNot Nothing AndAlso featureCallback(f) Then Return
                    featureCutListItems = f
                    f = CreateChildFeature(f, FeatureType.CustomProperties, CType(featureCutListItems, Feature), cutListItem)
                    If featureCallback IsNot Nothing AndAlso featureCallback(f) Then Return
                Next
            End If
        ElseIf Type = DocumentType.Assembly Then
            ' Assemblies get only MassProperties after the document-level features, and the
            ' callback is not invoked for it.
            f = CreateFeature(f, FeatureType.MassProperties, Nothing)
        End If


    End Sub


    ''' <summary>
    ''' previousFeature is not read. Kinds without a constructing case, such as View,
    ''' return Nothing and register nothing.
    ''' </summary>
    Private Function CreateFeature(ByVal previousFeature As IFeature, ByVal featureKind As FeatureType, ByVal feature As Object) As IFeature
        ' Every kind built here is owned by the document itself (constructed with Me) and is added
        ' to the base feature list in call order. The native object is cast only for Sheet and
        ' CutListItem.
        Dim f As IFeature = Nothing
        Select Case featureKind
            Case FeatureType.CustomProperties
                f = New CustomProperties(Me)
            Case FeatureType.SummaryInfo
                f = New SummaryInfo(Me)
            Case FeatureType.MassProperties
                f = New MaterialData(Me)
            Case FeatureType.Settings
                f = New DocumentSettings(Me)
            Case FeatureType.Sheet
                f = New Sheet(Me, CType(feature, Global.SolidWorks.Interop.swdocumentmgr.ISwDMSheet3))
            Case FeatureType.CutListItems
                f = New CutListItems(Me)
            Case FeatureType.CutListItem
                f = New CutListItem(Me, CType(feature, Global.SolidWorks.Interop.swdocumentmgr.ISwDMCutListItem4))
        End Select
        If f IsNot Nothing Then MyBase.AddFeature(CType(f, Feature))
        Return f
    End Function

    ''' <summary>
    ''' Follows the same pattern as CreateFeature, but builds each feature against parentFeature and
    ''' adds it under that parent through the two-argument AddFeature. This method has a View case
    ''' and lacks the Sheet, SummaryInfo and Settings cases.
    ''' </summary>
    Private Function CreateChildFeature(ByVal previousFeature As IFeature, ByVal featureKind As FeatureType, ByVal parentFeature As Feature, ByVal feature As Object) As IFeature
        Dim f As Feature = Nothing
        Select Case featureKind
            Case FeatureType.CustomProperties
                f = New CustomProperties(parentFeature)
            Case FeatureType.View
                f = New View(parentFeature, CType(feature, Global.SolidWorks.Interop.swdocumentmgr.ISwDMView))
            Case FeatureType.CutListItems
                f = New CutListItems(parentFeature)
            Case FeatureType.CutListItem
                f = New CutListItem(parentFeature, CType(feature, Global.SolidWorks.Interop.swdocumentmgr.ISwDMCutListItem4))
        End Select
        If f IsNot Nothing Then
            MyBase.AddFeature(parentFeature, f)
            ' A CutListItem child gets its own CustomProperties child through a recursive call.
            ' The following MassProperties call matches no case here, so it returns Nothing and
            ' adds nothing.
            If featureKind = FeatureType.CutListItem Then
                Dim customProps As IFeature = CreateChildFeature(Nothing, FeatureType.CustomProperties, f, feature)
                CreateChildFeature(customProps, FeatureType.MassProperties, f, feature)
            End If
        End If
        Return f
    End Function

    Public ReadOnly Property IsReadOnly() As Boolean
        Get
            Return _isReadOnly
        End Get
    End Property

    ''' <summary>
    ''' The first read without a value runs UpdatePartType, which assigns both flags before anything
    ''' else, so Value has a value when it is read. IsWeldment below works the same way.
    ''' </summary>
    Public Overrides ReadOnly Property IsSheetMetal As Boolean
        Get
            If Not _isSheetMetal.HasValue Then UpdatePartType()
            Return _isSheetMetal.Value
        End Get
    End Property

    Public Overrides ReadOnly Property IsWeldment As Boolean
        Get
            If Not _isWeldment.HasValue Then UpdatePartType()
            Return _isWeldment.Value
        End Get
    End Property

    ''' <summary>
    ''' Resets both flags to False, then lets the first weldment or sheet-metal cut-list item
    ''' decide, keeping the two flags mutually exclusive. An item that fails to cast or read is
    ''' logged and skipped, whereas GetCutListType turns such a failure into Weldment. It goes
    ''' through NativeDocument, so it opens a read-only handle if none is open and leaves it open.
    ''' </summary>
    Private Sub UpdatePartType()

        ' default 
        _isWeldment = False
        _isSheetMetal = False

        Dim cutlistArr As Array = TryCast(NativeDocument.GetCutListItems2(), System.Array)
        If cutlistArr IsNot Nothing Then
            For Each o As Object In cutlistArr
                Try
                    Select Case (CType(o, Global.SolidWorks.Interop.swdocumentmgr.ISwDMCutListItem4).CutlistType)
                        Case Global.SolidWorks.Interop.swdocumentmgr.swDMCutListType_e.swDMCutListType_Weldment
                            _isWeldment = True
                            _isSheetMetal = False
                            Exit For
                        Case Global.SolidWorks.Interop.swdocumentmgr.swDMCutListType_e.swDMCutListType_Sheetmetal
                            _isWeldment = False
                            _isSheetMetal = True
                            Exit For
                        Case Else

                    End Select

                Catch ex As Exception
                    Trace.WriteLine(ex)
                End Try

            Next
        End If
    End Sub

    ''' <summary>
    ''' Opens read-only immediately. A missing file therefore raises FileNotFoundException during
    ''' construction, and OpeningDocumentFailedException is raised if both open attempts in
    ''' GetDocument fail.
    ''' </summary>
    Public Sub New(ByVal context As IDocumentContext, ByVal fileName As String)
        MyBase.New(context, fileName)
        OpenConnection(True)
        Trace.TraceInformation(String.Format("{0} Document {1} was created.", Me.Context.ContextType, Me.FileName), Me.GetType.Name)
    End Sub

    ''' <summary>
    ''' Wraps a native document opened elsewhere and takes the file name from its FullName. Because
    ''' it is marked read-only, a later OpenConnection(True) reuses this handle, while
    ''' OpenConnection(False) closes it and reopens the file from disk.
    ''' </summary>
    Friend Sub New(ByVal context As IDocumentContext, ByVal nativeDoc As Global.SolidWorks.Interop.swdocumentmgr.ISwDMDocument20)
        MyBase.New(context, nativeDoc.FullName)
        _document = nativeDoc
        _isReadOnly = True
    End Sub

    ''' <summary>
    ''' Each access opens a read-only handle when none is open, so callers that use this property
    ''' reopen a closed document.
    ''' </summary>
    Friend ReadOnly Property NativeDocument() As Global.SolidWorks.Interop.swdocumentmgr.ISwDMDocument19
        Get
            If _document Is Nothing Then
                OpenConnection(True)
            End If
            Return _document
        End Get
    End Property

    ''' <summary>
    ''' Configurations is filled by Read. Before Read runs, or when the native active name is not
    ''' among the keys, the result is Nothing.
    ''' </summary>
    Public Overrides Function GetActiveConfiguration() As IConfiguration
        Dim c As IConfiguration = Nothing
        Dim configurationName As String = NativeDocument.ConfigurationManager.GetActiveConfigurationName()
        If Configurations.ContainsKey(configurationName) Then
            c = Configurations(configurationName)
        End If
        Return c
    End Function



    ''' <summary>
    ''' Returns each referenced path once, in the order the native call lists them, and removes
    ''' duplicates by exact string match. Virtual and non-virtual references are both kept.
    ''' </summary>
    Public Overrides Function GetReferencedDocuments() As String()
        If Me.IsDisposed Then Throw New ObjectDisposedException(FullPath)

        Dim returnValues As List(Of String) = New List(Of String)

        Dim options As Global.SolidWorks.Interop.swdocumentmgr.SwDMSearchOption = DirectCast(Me.Context, DocumentContext).Manager.GetSearchOptionObject()
        ' The three assignments combine to the filter value 62 (14 Or 32 Or 16).
        ' getDocumentReferences builds the same 62 when includeExtRefs is True and 30 otherwise.
        options.SearchFilters = 14
        options.SearchFilters = options.SearchFilters Or 32
        options.SearchFilters = options.SearchFilters Or 16

        Dim retrievedArray As System.Array = Nothing
        Dim fileNames As Object = Nothing, virtualFiles As Object = Nothing, lookedInFolders As Object = Nothing

        ' fileNames, virtualFiles and lookedInFolders are ByRef outputs filled by the call. The
        ' loop reads virtualFiles at the same index as the returned paths, so it needs at least as
        ' many entries.
        retrievedArray = CType(NativeDocument.GetAllExternalReferences4(options, fileNames, virtualFiles, lookedInFolders), System.Array)
        If retrievedArray IsNot Nothing Then
            Dim piPaths As ArrayList = New ArrayList(retrievedArray)
            Dim piFileNames As ArrayList = New ArrayList(DirectCast(fileNames, Array))
            Dim piLookedInFolder As ArrayList = New ArrayList(DirectCast(lookedInFolders, Array))
            Dim piVirtualFiles As ArrayList = New ArrayList(DirectCast(virtualFiles, Array))

            For i As Integer = 0 To piPaths.Count - 1
                Dim Ref = New With {.Path = CType(piPaths.Item(i), String), .IsVirtual = CType(piVirtualFiles.Item(i), Boolean)}
                If returnValues.Contains(Ref.Path) Then Continue For
                returnValues.Add(Ref.Path)
            Next i
        End If

        Return returnValues.ToArray()
    End Function

    ''' <summary>
    ''' Builds one DocumentReferenceInfo per non-virtual reference path. The flag and configuration
    ''' come from matching file names against the components of the active configuration. A
    ''' reference whose file name equals a component's gets True and that component's configuration
    ''' name; any other reference gets False and Nothing.
    ''' </summary>
    Public Overrides Function GetRerefencedDoucumentInfos() As IEnumerable(Of DocumentReferenceInfo)

        Dim getComponentPartNos As Func(Of Dictionary(Of String, String)) =
            Function()
                ' Only assemblies have components to map. Other types get an empty map, so all
                ' their references come out with False.
                If Me.Type <> Interfaces.Cad.DocumentType.Assembly Then
                    Return New Dictionary(Of String, String)()
                End If

                With Me.NativeDocument.ConfigurationManager
                    Dim activeConfiguration = .GetActiveConfigurationName
                    Dim components As Array = DirectCast(DirectCast(.GetConfigurationByName(activeConfiguration), Global.SolidWorks.Interop.swdocumentmgr.SwDMConfiguration2).GetComponents(), System.Array)
                    If components Is Nothing Then Return New Dictionary(Of String, String)()

                    ' Distinct uses ComponentInfo equality, which compares FileName alone, so
                    ' repeated components collapse and ToDictionary never meets a duplicate key.
                    ' Example: bolt.sldprt used once in configuration M6 and once in M8 ends up as
                    ' a single bolt.sldprt key.
                    Return components.Cast(Of Global.SolidWorks.Interop.swdocumentmgr.SwDMComponent10).Select(
                        Function(c)
                            ' Path.GetFileName drops the folder, so components with the same file
                            ' name in different folders also merge into one key.
                            Return New ComponentInfo With {.FileName = Path.GetFileName(c.PathName), .ConfigurationName = c.ConfigurationName}
                        End Function
                        ).Distinct().ToDictionary(Function(i) i.FileName, Function(i) i.ConfigurationName)
                End With

            End Function


        Dim getDocumentReferences As Func(Of Boolean, List(Of String)) =
            Function(includeExtRefs As Boolean)
                ' Throws before any native call once the object is disposed.
                If Me.IsDisposed Then Throw New ObjectDisposedException(FullPath)

                Dim referencePaths As List(Of String) = New List(Of String)

                Dim options As Global.SolidWorks.Interop.swdocumentmgr.SwDMSearchOption = DirectCast(Me.Context, DocumentContext).Manager.GetSearchOptionObject()
                ' 14 Or 16 gives 30, and includeExtRefs adds 32 for a total of 62, the same filter
                ' GetReferencedDocuments uses.
                options.SearchFilters = 14
                options.SearchFilters = options.SearchFilters Or 16
                If includeExtRefs Then
                    options.SearchFilters = options.SearchFilters Or 32
                End If

                Dim retrievedArray As System.Array = Nothing
                Dim fileNames As Object = Nothing, virtualFiles As Object = Nothing, lookedInFolders As Object = Nothing

                retrievedArray = CType(NativeDocument.GetAllExternalReferences4(options, fileNames, virtualFiles, lookedInFolders), System.Array)
                If retrievedArray IsNot Nothing Then
                    Dim piPaths As ArrayList = New ArrayList(retrievedArray)
                    Dim piFileNames As ArrayList = New ArrayList(DirectCast(fileNames, Array))
                    Dim piLookedInFolder As ArrayList = New ArrayList(DirectCast(lookedInFolders, Array))
                    Dim piVirtualFiles As ArrayList = New ArrayList(DirectCast(virtualFiles, Array))

                    For i As Integer = 0 To piPaths.Count - 1
                        Dim Ref = New With {.Path = CType(piPaths.Item(i), String), .IsVirtual = CType(piVirtualFiles.Item(i), Boolean)}
                        ' Unlike GetReferencedDocuments, this drops references the native call
                        ' flags as virtual, and removes duplicates by exact path.
                        If Not Ref.IsVirtual AndAlso Not referencePaths.Contains(Ref.Path) Then referencePaths.Add(Ref.Path)
                    Next i
                End If

                Return referencePaths
            End Function


        ' get component part nos before actual references
        ' otherwise .GetVirtualComponentFiles() returns nothing ???
        Dim componentPartNos = getComponentPartNos.Invoke()
        ' get references after retriving component part nos
        Dim documentReferences = getDocumentReferences.Invoke(True)
        ' combine both, component part nos from previous references and virtual components from document references
        Dim returnValues As List(Of DocumentReferenceInfo) = New List(Of DocumentReferenceInfo)
        ' Matching uses only the file name and is case-sensitive under the dictionary's default
        ' comparer.
        For Each reference As String In documentReferences
            Dim referenceFileName As String = Path.GetFileName(reference)
            Dim isVirtual As Boolean = componentPartNos.ContainsKey(referenceFileName)

            Dim configurationName As String = Nothing
            If isVirtual Then
                configurationName = componentPartNos(referenceFileName)
            End If

            returnValues.Add(New DocumentReferenceInfo(reference, isVirtual, configurationName))
        Next

        Return returnValues

    End Function
    ''' <summary>
    ''' Equality and hash use FileName alone so that Distinct can merge components by file. FileName
    ''' must not be Nothing, and Equals accepts only ComponentInfo values because of the DirectCast.
    ''' </summary>
    Private Structure ComponentInfo
        Public FileName As String
        Public ConfigurationName As String

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim ci As ComponentInfo = DirectCast(obj, ComponentInfo)
            Return ci.FileName.Equals(Me.FileName)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return Me.FileName.GetHashCode()
        End Function
    End Structure

    ''' <summary>
    ''' An open handle is reused only when the requested mode equals the current IsReadOnly;
    ''' otherwise it is closed and the file is reopened. _isReadOnly records the requested mode even
    ''' when GetDocument fell back to a read-only open. Example: after the Friend constructor,
    ''' OpenConnection(False) closes the wrapped handle and opens FullPath writable.
    ''' </summary>
    Public Overrides Sub OpenConnection(ByVal allowReadOnly As Boolean)
        If _document IsNot Nothing Then
            If allowReadOnly = IsReadOnly Then Return
            _document.CloseDoc()
            _document = Nothing
        End If
        _document = GetDocument(allowReadOnly)
        _isReadOnly = allowReadOnly

    End Sub

    Public Overrides ReadOnly Property ConnectionIsOpen() As Boolean
        Get
            Return _document IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Leaves _isReadOnly unchanged. Because _document becomes Nothing, the next OpenConnection
    ''' always opens the file afresh.
    ''' </summary>
    Public Overrides Sub CloseConnection()
        If _document IsNot Nothing Then
            _document.CloseDoc()
            _document = Nothing
        End If
    End Sub

    Public Overrides ReadOnly Property Type() As DocumentType
        Get
            ' Derived from the path on every call rather than from the native document, so it
            ' works while closed and lets GetDocument choose the native type before any handle
            ' exists.
            Return SolbeLia.SolidWorks.Common.DocumentContext.GetDocumentTypeFromFileName(FullPath)
        End Get
    End Property

    ''' <summary>
    ''' The three unit getters read _document directly, so they return -1 cast to the enum while
    ''' closed instead of opening a connection. A COMException from the setting read is logged and
    ''' also yields -1.
    ''' </summary>
    Public Overrides Function GetUnitMassPropMassVolume() As VolumeUnit
        If _document Is Nothing Then Return CType(-1, VolumeUnit)
        Try
            Return CType(_document.GetSwDmSettingInteger(Global.SolidWorks.Interop.swdocumentmgr.swDmDocumentUnitsIntegerValue_e.swDmUnitsMassPropVolume), VolumeUnit)
        Catch ex As COMException
            Trace.TraceError(ex.Message)
        End Try
        Return CType(-1, VolumeUnit)
    End Function

    Public Overrides Function GetUnitMassPropMassLength() As LengthUnit
        If _document Is Nothing Then Return CType(-1, LengthUnit)
        Try
            Return CType(_document.GetSwDmSettingInteger(Global.SolidWorks.Interop.swdocumentmgr.swDmDocumentUnitsIntegerValue_e.swDmUnitsMassPropLength), LengthUnit)
        Catch ex As COMException
            Trace.TraceError(ex.Message)
        End Try
        Return CType(-1, LengthUnit)
    End Function

    Public Overrides Function GetUnitMassPropMass() As MassUnit
        If _document Is Nothing Then Return CType(-1, MassUnit)
        Try
            Return CType(_document.GetSwDmSettingInteger(Global.SolidWorks.Interop.swdocumentmgr.swDmDocumentUnitsIntegerValue_e.swDmUnitsMassPropMass), MassUnit)
        Catch ex As COMException
            Trace.TraceError(ex.Message)
        End Try
        Return CType(-1, MassUnit)
    End Function

    ''' <summary>
    ''' Writes through the open handle only and returns False when closed. A native error code of 0
    ''' counts as success; any other code is logged with the managed thread id and returns False.
    ''' </summary>
    Public Overrides Function Save() As Boolean
        If _document Is Nothing Then Return False
        Dim threadId As Integer = Threading.Thread.CurrentThread.ManagedThreadId
        Trace.TraceInformation("{0}: Saving document {1}", threadId, FullPath)
        Dim errorCode = _document.Save()
        If errorCode = 0 Then
            Trace.TraceInformation("{0}: Document {1} was saved.", threadId, FullPath)
            Return True
        Else
            Trace.TraceInformation("{0}: Failed to save document {1}: error = {2}.", threadId, FullPath, errorCode)
            Return False
        End If
    End Function

    Public Overrides Function SaveAs(ByVal fileName As String) As Boolean
        If _document Is Nothing Then Return False
        If _document.SaveAs(fileName) = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Copies the file on disk, overwriting any existing target, then clears the read-only
    ''' attribute that File.Copy can carry over from the source. The copy is obtained through the
    ''' context service, and this instance stays bound to FullPath.
    ''' </summary>
    Public Overrides Function SaveAsCopy(ByVal fileName As String) As IDocument
        System.IO.File.Copy(FullPath, fileName, True)
        Dim copyInfo As New System.IO.FileInfo(fileName)
        copyInfo.IsReadOnly = False
        Return Context.ContextService.GetDocument(fileName)
    End Function

    ''' <summary>
    ''' A missing file fails early with FileNotFoundException. Types other than part, assembly or
    ''' drawing are passed as the Unknown native type.
    ''' </summary>
    Private Function GetDocument(ByVal allowReadOnly As Boolean) As Global.SolidWorks.Interop.swdocumentmgr.ISwDMDocument20
        If Not System.IO.File.Exists(FullPath) Then
            Throw New System.IO.FileNotFoundException(FullPath)
        End If
        Dim dmDocumentType As Global.SolidWorks.Interop.swdocumentmgr.SwDmDocumentType
        Select Case Type
            Case DocumentType.Part
                dmDocumentType = Global.SolidWorks.Interop.swdocumentmgr.SwDmDocumentType.swDmDocumentPart
            Case DocumentType.Assembly
                dmDocumentType = Global.SolidWorks.Interop.swdocumentmgr.SwDmDocumentType.swDmDocumentAssembly
            Case DocumentType.Drawing
                dmDocumentType = Global.SolidWorks.Interop.swdocumentmgr.SwDmDocumentType.swDmDocumentDrawing
            Case Else
                dmDocumentType = Global.SolidWorks.Interop.swdocumentmgr.SwDmDocumentType.swDmDocumentUnknown
        End Select
        Dim manager As Global.SolidWorks.Interop.swdocumentmgr.ISwDMApplication4 = DirectCast(Context, DocumentContext).Manager
        Dim nativeDoc As Global.SolidWorks.Interop.swdocumentmgr.ISwDMDocument20 = Nothing
        Dim errorCode As Global.SolidWorks.Interop.swdocumentmgr.SwDmDocumentOpenError
        ' The two branches differ only in the read-only argument, which equals allowReadOnly.
        If allowReadOnly Then
            nativeDoc = CType(manager.GetDocument(FullPath, dmDocumentType, True, errorCode), Global.SolidWorks.Interop.swdocumentmgr.ISwDMDocument20)
        Else
            nativeDoc = CType(manager.GetDocument(FullPath, dmDocumentType, False, errorCode), Global.SolidWorks.Interop.swdocumentmgr.ISwDMDocument20)
        End If
        ' A Fail result leads to one read-only retry, and only a second Fail throws. Other open
        ' error codes are not checked, so the handle is returned as the manager gave it.
        If errorCode = Global.SolidWorks.Interop.swdocumentmgr.SwDmDocumentOpenError.swDmDocumentOpenErrorFail Then
            ' failed to open document, try to open read only.
            nativeDoc = CType(manager.GetDocument(FullPath, dmDocumentType, True, errorCode), Global.SolidWorks.Interop.swdocumentmgr.ISwDMDocument20)
        End If
        If errorCode = Global.SolidWorks.Interop.swdocumentmgr.SwDmDocumentOpenError.swDmDocumentOpenErrorFail Then
            Throw New OpeningDocumentFailedException(String.Format("Failed to open document {0}", FullPath))
        End If
        Return nativeDoc
    End Function

    ''' <summary>
    ''' Reads the named configuration's mass array, taking index 3 as density, 4 as mass and 5 as
    ''' volume. ElementAtOrDefault yields 0 past the end, so a four-element array gives mass 0 and
    ''' volume 0. Uses _document directly, so it returns Nothing while closed instead of opening,
    ''' and also when no array comes back.
    ''' </summary>
    Public Overrides Function GetMassProperties(configurationName As String) As IMassProperties
        If _document Is Nothing Then Return Nothing
        Dim swmassproperties As Global.SolidWorks.Interop.swdocumentmgr.SwDmMassPropError
        Dim retrievedArray As System.Array = CType(_document.ConfigurationManager.GetConfigurationByName(configurationName).GetMassProperties(swmassproperties), System.Array)
        If retrievedArray IsNot Nothing Then
            Dim linqReturn As IEnumerable(Of Double) = retrievedArray.Cast(Of Double)()
            Dim volume As Double = linqReturn.ElementAtOrDefault(5)
            Dim massDensity As Double = linqReturn.ElementAtOrDefault(3)
            Dim mass As Double = linqReturn.ElementAtOrDefault(4)
            Try
                Dim lengthUnitValue As Integer = _document.GetSwDmSettingInteger(Global.SolidWorks.Interop.swdocumentmgr.swDmDocumentUnitsIntegerValue_e.swDmUnitsMassPropLength)
                Dim massUnitValue As Integer = _document.GetSwDmSettingInteger(Global.SolidWorks.Interop.swdocumentmgr.swDmDocumentUnitsIntegerValue_e.swDmUnitsMassPropMass)
                Dim volumeUnitValue As Integer = _document.GetSwDmSettingInteger(Global.SolidWorks.Interop.swdocumentmgr.swDmDocumentUnitsIntegerValue_e.swDmUnitsMassPropVolume)
                Return New MassProperties(volume, massDensity, mass, CType(massUnitValue, MassUnit), CType(lengthUnitValue, LengthUnit), CType(volumeUnitValue, VolumeUnit))
            Catch ex As COMException
                ' seems to be a change in SolidWorks 2012, units are returned in a differnt way
                ' there are some plans to fix this in SolidWorks 2013, otherwise this catch block is the solution
                Return New MassProperties(volume, massDensity, mass, CType(-1, MassUnit), CType(-1, LengthUnit), CType(-1, VolumeUnit))
            End Try
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The base class is disposed first, then the handle is closed. _document is cleared either
    ''' way, so a second Dispose skips CloseDoc.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        If _document IsNot Nothing Then
            _document.CloseDoc()
        End If
        _document = Nothing

    End Sub

    ''' <summary>
    ''' Maps each lower-cased file name to the full reference path as stored in the document.
    ''' ReplaceReferencedDocument builds it on first use, and it is kept for the life of the object.
    ''' </summary>
    Private _references As Dictionary(Of String, String)
    Private Sub ResolveReferences()
        _references = New Dictionary(Of String, String)
        Dim options As Global.SolidWorks.Interop.swdocumentmgr.SwDMSearchOption = DirectCast(Me.Context, DocumentContext).Manager.GetSearchOptionObject()
        ' Uses the filter value 127, which includes every bit set in the 62 used by the other
        ' reference queries.
        options.SearchFilters = 127

        Dim fileNames As Object = Nothing, virtualFiles As Object = Nothing, lookedInFolders As Object = Nothing
        Dim retrievedArray As Object = _document.GetAllExternalReferences4(options, fileNames, virtualFiles, lookedInFolders)

        If retrievedArray IsNot Nothing Then
            Dim piPaths As ArrayList = New ArrayList(DirectCast(retrievedArray, Array))
            ' When two references share a file name in different folders, only the first path
            ' listed is kept, so replacement can target only that one.
            For Each referencePath As String In piPaths
                Dim name As String = IO.Path.GetFileName(referencePath).ToLower()
                If Not _references.ContainsKey(name) Then
                    _references.Add(name, referencePath)
                End If
            Next referencePath
        End If
    End Sub
    ''' <summary>
    ''' Matches by file name, case-insensitively through lower-casing, so the folder in oldPath does
    ''' not matter. Example: D:\old\Bolt.SLDPRT matches a stored C:\lib\bolt.sldprt, and that stored
    ''' path is what ReplaceReference receives. True means a match was found; the native result is
    ''' not checked and nothing is saved here. A writable handle is opened only when none is open.
    ''' </summary>
    Public Overrides Function ReplaceReferencedDocument(ByVal oldPath As String, ByVal newPath As String) As Boolean
        If _document Is Nothing Then OpenConnection(False)
        If _references Is Nothing Then ResolveReferences()
        Dim s As String = IO.Path.GetFileName(oldPath).ToLower()
        If _references.ContainsKey(s) Then
            oldPath = _references(s)
            _document.ReplaceReference(oldPath, newPath)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Opens writable if closed, and only assemblies continue. The recursion starts from the
    ''' components of the active configuration, and one default search option object is shared by
    ''' all levels.
    ''' </summary>
    Public Overrides Sub ReplaceVirtualComponentReferences(ByVal fileNames As Dictionary(Of String, String))
        If _document Is Nothing Then OpenConnection(False)
        If Type <> DocumentType.Assembly Then
            Exit Sub
        End If
        With _document.ConfigurationManager
            Dim activeConfiguration = .GetActiveConfigurationName
            Dim dmConfiguration As Global.SolidWorks.Interop.swdocumentmgr.SwDMConfiguration2 = CType(.GetConfigurationByName(activeConfiguration), Global.SolidWorks.Interop.swdocumentmgr.SwDMConfiguration2)
            If dmConfiguration IsNot Nothing Then
                Dim components As Array = CType(dmConfiguration.GetComponents(), System.Array)
                If components IsNot Nothing Then
                    Dim searchOption As Global.SolidWorks.Interop.swdocumentmgr.SwDMSearchOption = DirectCast(Context, DocumentContext).Manager.GetSearchOptionObject()
                    ReplaceVirtualComponentReferencesRecursive(components, fileNames, searchOption)
                End If
            End If
        End With
    End Sub
    Private Sub ReplaceVirtualComponentReferencesRecursive(
                    ByVal componentArray As System.Array,
                    ByVal fileNames As Dictionary(Of String, String),
                    ByVal searchOption As Global.SolidWorks.Interop.swdocumentmgr.SwDMSearchOption
        )
        ' Only virtual components are opened; non-virtual ones are neither changed nor descended
        ' into. In each virtual component, references whose file name is a key of fileNames
        ' (exact, case-sensitive) are redirected to the mapped path. Its own components are
        ' handled before it is saved, so nested virtual documents are saved and closed ahead of
        ' their container. A failure is logged and the loop moves on, and CloseDoc runs in Finally
        ' either way.
        For Each c As Global.SolidWorks.Interop.swdocumentmgr.SwDMComponent11 In componentArray.Cast(Of Global.SolidWorks.Interop.swdocumentmgr.SwDMComponent11)
            If c.IsVirtual Then

                Dim errorCode As Global.SolidWorks.Interop.swdocumentmgr.SwDmDocumentOpenError

                Dim doc As Global.SolidWorks.Interop.swdocumentmgr.ISwDMDocument20 = CType(c.GetDocument2(
                        False,
                        searchOption,
                        errorCode
                    ), Global.SolidWorks.Interop.swdocumentmgr.ISwDMDocument20)
                ' A component that cannot be opened is skipped with a warning, and its nested
                ' components are not visited.
                If doc Is Nothing Then
                    Trace.TraceWarning("Could not open virtual component: {0}", c.PathName)
                    Continue For
                End If
                Try
                    Dim f1 As Object = Nothing
                    Dim f2 As Object = Nothing
                    Dim f3 As Object = Nothing
                    Dim externalFiles As System.Array = CType(doc.GetAllExternalReferences4(searchOption, f1, f2, f3), System.Array)
                    Dim configurationManager As Global.SolidWorks.Interop.swdocumentmgr.SwDMConfigurationMgr
                    If externalFiles IsNot Nothing Then
                        Dim piPaths As ArrayList = New ArrayList(externalFiles)
                        For i As Integer = 0 To piPaths.Count - 1
                            Dim referencePath As String = CType(piPaths(i), String)
                            Dim referenceFileName As String = System.IO.Path.GetFileName(referencePath)
                            If fileNames.ContainsKey(referenceFileName) Then
                                Dim newPath As String = fileNames(referenceFileName)
                                doc.ReplaceReference(referencePath, newPath)
                                Trace.TraceInformation("Replaced reference in virtual component {0}: {1} to {2}", c.PathName, referencePath, newPath)
                            End If
                        Next
                    End If

                    configurationManager = doc.ConfigurationManager
                    If configurationManager IsNot Nothing Then
                        Dim activeConfiguration = configurationManager.GetActiveConfigurationName
                        Dim dmConfiguration As Global.SolidWorks.Interop.swdocumentmgr.SwDMConfiguration2 = CType(configurationManager.GetConfigurationByName(activeConfiguration), Global.SolidWorks.Interop.swdocumentmgr.SwDMConfiguration2)
                        If dmConfiguration IsNot Nothing Then
                            Dim components As Array = CType(dmConfiguration.GetComponents(), System.Array)
                            If components IsNot Nothing Then
                                ReplaceVirtualComponentReferencesRecursive(components, fileNames, searchOption)
                            End If
                        End If
                    End If
                    doc.Save()
                Catch ex As Exception
                    Trace.TraceError("Error replacing references in virtual component {0}: {1}", c.PathName, ex.Message)
                Finally
                    doc.CloseDoc()
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing while closed. An empty or Nothing name reads the document's custom
    ''' properties, and any other name reads that configuration's; the delegate lets one loop call
    ''' whichever GetCustomPropertyValues applies. Item1 holds the names and Item2 the values at
    ''' matching positions, and both are empty arrays when there are no properties.
    ''' </summary>
    Public Function GetRawProperties(ByVal configurationName As String) As Tuple(Of Object, Object)
        If _document Is Nothing Then Return Nothing
        Dim propertyNames As Array = Nothing
        Dim getProperty As GetCustomPropertyDelegate

        Dim propertyValuesList As List(Of String) = New List(Of String)
        If String.IsNullOrEmpty(configurationName) Then
            propertyNames = CType(_document.GetCustomPropertyNames(), Array)
            getProperty = AddressOf _document.GetCustomPropertyValues
        Else
            Dim config As Global.SolidWorks.Interop.swdocumentmgr.SwDMConfiguration10 = CType(_document.ConfigurationManager.GetConfigurationByName(configurationName), Global.SolidWorks.Interop.swdocumentmgr.SwDMConfiguration10)
            propertyNames = CType(config.GetCustomPropertyNames(), Array)
            getProperty = AddressOf config.GetCustomPropertyValues
        End If
        If propertyNames Is Nothing Then
            propertyNames = Array.CreateInstance(GetType(String), 0)
        End If

        propertyNames.Cast(Of String).ToList().ForEach(
            Sub(name)
                Dim valueout As String = String.Empty
                ' Each call asks for the value as text and receives the linked-to output in
                ' valueout, which is discarded; only the returned value is kept.
                Dim value = getProperty.Invoke(name, Global.SolidWorks.Interop.swdocumentmgr.SwDmCustomInfoType.swDmCustomInfoText, valueout)
                propertyValuesList.Add(value)
            End Sub
        )

        Return New Tuple(Of Object, Object)(propertyNames, propertyValuesList.ToArray())
    End Function

    ''' <summary>
    ''' Follows ParentName sources up through parent configurations until one gives a definite
    ''' answer. The configuration-name case returns the name of the configuration reached; the
    ''' fallback case returns the name originally passed in. A missing configuration also returns
    ''' that name.
    ''' </summary>
    Public Function GetPartNo(configurationName As String) As String
        If _document Is Nothing Then Return Nothing
        Dim config As Global.SolidWorks.Interop.swdocumentmgr.ISwDMConfiguration14 = CType(_document.ConfigurationManager.GetConfigurationByName(configurationName), Global.SolidWorks.Interop.swdocumentmgr.ISwDMConfiguration14)
        If config Is Nothing Then Return configurationName
        ' Repeats only while the source is ParentName. Example: configuration A with source
        ' ParentName and parent Base with source ConfigurationName makes two passes and returns
        ' Base.
        Do
            Select Case CType(config.BOMPartNoSource, Global.SolidWorks.Interop.swdocumentmgr.swDmBOMPartNumberSource)
                Case Global.SolidWorks.Interop.swdocumentmgr.swDmBOMPartNumberSource.swDmBOMPartNumber_UserSpecified 'document's partno
                    Return config.AlternateName
                Case Global.SolidWorks.Interop.swdocumentmgr.swDmBOMPartNumberSource.swDmBOMPartNumber_ConfigurationName 'value in the documents cfg name field
                    Return config.Name
                Case Global.SolidWorks.Interop.swdocumentmgr.swDmBOMPartNumberSource.swDmBOMPartNumber_DocumentName 'filename of the document
                    Return Me.FileName
                Case Global.SolidWorks.Interop.swdocumentmgr.swDmBOMPartNumberSource.swDmBOMPartNumber_ParentName
                    'value is inherited from the configurations parent 
                    config = CType(_document.ConfigurationManager.GetConfigurationByName(config.GetParentConfigurationName), Global.SolidWorks.Interop.swdocumentmgr.ISwDMConfiguration14)   '<-- changes the outer "config" loop
                Case Else
                    Return configurationName
            End Select
        Loop
    End Function

    ''' <summary>
    ''' Show is the fallback for a closed document, a missing configuration and any value outside
    ''' the three known results.
    ''' </summary>
    Public Function GetComponentDisplayState(ByVal configurationName As String) As ComponentDisplayState
        If _document Is Nothing Then Return ComponentDisplayState.Show
        Dim config As Global.SolidWorks.Interop.swdocumentmgr.ISwDMConfiguration17 = CType(_document.ConfigurationManager.GetConfigurationByName(configurationName), Global.SolidWorks.Interop.swdocumentmgr.ISwDMConfiguration17)
        If config Is Nothing Then Return ComponentDisplayState.Show
        Select Case CType(config.ShowChildComponentsInBOM2, Global.SolidWorks.Interop.swdocumentmgr.swDmShowChildComponentsInBOMResult)
            Case Global.SolidWorks.Interop.swdocumentmgr.swDmShowChildComponentsInBOMResult.swDmShowChildComponentsInBOM_TRUE
                Return ComponentDisplayState.Show
            Case Global.SolidWorks.Interop.swdocumentmgr.swDmShowChildComponentsInBOMResult.swDmShowChildComponentsInBOM_FALSE
                Return ComponentDisplayState.Hide
            Case Global.SolidWorks.Interop.swdocumentmgr.swDmShowChildComponentsInBOMResult.swDmShowChildComponentsInBOM_Promote
                Return ComponentDisplayState.Promote
        End Select
        Return ComponentDisplayState.Show
    End Function

    ''' <summary>
    ''' These summary properties read _document directly and return an empty string while closed
    ''' without reopening.
    ''' </summary>
    Public ReadOnly Property Title() As String
        Get
            If _document Is Nothing Then Return String.Empty
            Return _document.Title
        End Get
    End Property
    Public ReadOnly Property Author() As String
        Get
            If _document Is Nothing Then Return String.Empty
            Return _document.Author
        End Get
    End Property

    Public ReadOnly Property Comments() As String
        Get
            If _document Is Nothing Then Return String.Empty
            Return _document.Comments
        End Get
    End Property

    Public ReadOnly Property Subject() As String
        Get
            If _document Is Nothing Then Return String.Empty
            Return _document.Subject
        End Get
    End Property

    Public ReadOnly Property Keywords() As String
        Get
            If _document Is Nothing Then Return String.Empty
            Return _document.Keywords
        End Get
    End Property

    ''' <summary>
    ''' Expands each cut-list item into Quantity separate references, numbered by one running index
    ''' from 1 across all items. Example: quantities 2 and 3 give indexes 1 and 2 for the first item
    ''' and 3, 4 and 5 for the second; a quantity below 1 adds nothing. The result is empty when
    ''' closed, when the configuration is missing or when there are no items.
    ''' </summary>
    Public Function GetCutListItems(ByVal configurationName As String) As IEnumerable(Of IDocumentReference)
        If _document Is Nothing Then Return New IDocumentReference() {}
        Dim _config As Global.SolidWorks.Interop.swdocumentmgr.ISwDMConfiguration17 = CType(_document.ConfigurationManager.GetConfigurationByName(configurationName), Global.SolidWorks.Interop.swdocumentmgr.ISwDMConfiguration17)
        If _config Is Nothing Then Return New IDocumentReference() {}
        Dim arr As System.Array = TryCast(_config.GetCutListItems(), System.Array)
        If arr Is Nothing Then Return New IDocumentReference() {}
        Dim l As IEnumerable(Of Global.SolidWorks.Interop.swdocumentmgr.ISwDMCutListItem4) = arr.Cast(Of Global.SolidWorks.Interop.swdocumentmgr.ISwDMCutListItem4)()
        If l Is Nothing Then Return New IDocumentReference() {}
        If l.Count() = 0 Then Return New IDocumentReference() {}

        Dim returnValue As New List(Of IDocumentReference)
        Dim documentPath As String = FullPath
        Dim index As Integer = 1
        For Each item As Global.SolidWorks.Interop.swdocumentmgr.ISwDMCutListItem4 In l
            For i As Integer = 1 To item.Quantity
                Dim reference As CutListItemReference = New CutListItemReference(item, documentPath, configurationName, index)
                returnValue.Add(reference)
                index = index + 1
            Next i
        Next
        Return returnValue
    End Function


    ''' <summary>
    ''' Drawings use the PNG preview of the active sheet, and other types use the preview of the
    ''' active configuration. The bytes are decoded and re-encoded by the target's extension, so the
    ''' file format follows the name. Only .png, .bmp and .jpg are accepted after lower-casing;
    ''' .jpeg or a missing extension returns False without writing.
    ''' </summary>
    Public Overrides Function SavePreviewBitmap(targetPath As String) As Boolean
        If _document Is Nothing Then Return False
        Dim nativeConfigurationManager As Global.SolidWorks.Interop.swdocumentmgr.SwDMConfigurationMgr =
            _document.ConfigurationManager
        Dim imageData As Byte()
        Dim previewError As Global.SolidWorks.Interop.swdocumentmgr.SwDmPreviewError
        If Me.Type = DocumentType.Drawing Then
            Dim activeSheetName = Me._document.GetActiveSheetName()
            Dim sheets As Array = DirectCast(Me._document.GetSheets(), Array)
            If sheets Is Nothing Then
                Return False
            End If

            Dim nativeSheet = (From s As Global.SolidWorks.Interop.swdocumentmgr.ISwDMSheet4 In sheets Where s.Name = activeSheetName).FirstOrDefault()
            If nativeSheet Is Nothing Then Return False

            imageData = DirectCast(nativeSheet.GetPreviewPNGBitmapBytes(previewError), Byte())
        Else
            Dim configuration17 As Global.SolidWorks.Interop.swdocumentmgr.SwDMConfiguration17 =
                CType(nativeConfigurationManager.GetConfigurationByName(nativeConfigurationManager.GetActiveConfigurationName()),
                      Global.SolidWorks.Interop.swdocumentmgr.SwDMConfiguration17)
            imageData = DirectCast(configuration17.GetPreviewBitmapBytes(previewError), Byte())
        End If
        If imageData Is Nothing Then Return False
        Using stream As New MemoryStream(imageData)
            stream.Seek(0, SeekOrigin.Begin)
            ' The stream stays open around the image because Image.FromStream needs its source
            ' stream for the image's lifetime.
            Using image As Drawing.Image = Drawing.Image.FromStream(stream)
                ' create bitmap and stream here
                Dim extension As String = System.IO.Path.GetExtension(targetPath).ToLower
                Dim imageFormat As Drawing.Imaging.ImageFormat
                Select Case extension
                    Case ".png"
                        imageFormat = Drawing.Imaging.ImageFormat.Png
                    Case ".bmp"
                        imageFormat = Drawing.Imaging.ImageFormat.Bmp
                    Case ".jpg"
                        imageFormat = Drawing.Imaging.ImageFormat.Jpeg
                    Case Else
                        Return False
                End Select

                image.Save(targetPath, imageFormat)
                Return True
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Get the image data of the preview bitmap.
    ''' </summary>
    ''' <returns>The image data as a byte array</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetPreviewBitmapBytes() As Byte()
        If _document Is Nothing Then Return Nothing
        Dim nativeConfMgr As Global.SolidWorks.Interop.swdocumentmgr.SwDMConfigurationMgr = _document.ConfigurationManager
        Dim imageData As Byte()
        Dim previewError As Global.SolidWorks.Interop.swdocumentmgr.SwDmPreviewError
        ' Chooses the source the same way as SavePreviewBitmap but returns the native bytes
        ' unchanged, so drawings give PNG data. Returns Nothing when no sheets exist or none
        ' carries the active sheet name.
        If Me.Type = DocumentType.Drawing Then
            Dim activeSheetName = Me._document.GetActiveSheetName()
            Dim sheets As Array = DirectCast(Me._document.GetSheets(), Array)
            If sheets Is Nothing Then
                Return Nothing
            End If

            Dim nativeSheet = (From s As Global.SolidWorks.Interop.swdocumentmgr.ISwDMSheet4 In sheets Where s.Name = activeSheetName).FirstOrDefault()
            If nativeSheet Is Nothing Then Return Nothing

            imageData = DirectCast(nativeSheet.GetPreviewPNGBitmapBytes(previewError), Byte())
        Else
            Dim configuration17 As Global.SolidWorks.Interop.swdocumentmgr.SwDMConfiguration17 =
                CType(nativeConfMgr.GetConfigurationByName(nativeConfMgr.GetActiveConfigurationName()),
                      Global.SolidWorks.Interop.swdocumentmgr.SwDMConfiguration17)
            imageData = DirectCast(configuration17.GetPreviewBitmapBytes(previewError), Byte())
        End If
        Return imageData
    End Function

    ''' <summary>
    ''' Goes through NativeDocument, so unlike the unit getters it opens a read-only handle when
    ''' closed. The integer is passed to the native call as a setting id without checks.
    ''' </summary>
    Public Function GetRawSetting(ByVal setting As Integer) As Integer
        If NativeDocument Is Nothing Then Return 0
        Return NativeDocument.GetSwDmSettingInteger(setting)
    End Function


    ''' <summary>
    ''' Its shape matches both GetCustomPropertyValues methods used in GetRawProperties, which lets
    ''' one loop serve document and configuration properties.
    ''' </summary>
    Private Delegate Function GetCustomPropertyDelegate(ByVal propertyName As String, ByRef propertyType As Global.SolidWorks.Interop.swdocumentmgr.SwDmCustomInfoType, ByRef linkedTo As String) As String

    ''' <summary>
    ''' As an iterator it does nothing until enumeration starts; non-drawings yield nothing, and a
    ''' closed document is opened writable. Every revision table contributes one RevisionInfo per
    ''' data row.
    ''' </summary>
    Public Overrides Iterator Function ReadRevisions() As IEnumerable(Of RevisionInfo)
        If Me.Type <> DocumentType.Drawing Then Return
        If Me._document Is Nothing Then Me.OpenConnection(False)
        Dim tableNames As IEnumerable(Of String) = CType(Me._document.GetTableNames(Global.SolidWorks.Interop.swdocumentmgr.SwDmTableType.swDmTableTypeRevision), Array).Cast(Of String)()
        For Each tableName In tableNames
            Dim table As Global.SolidWorks.Interop.swdocumentmgr.SwDMTable = Me._document.GetTable(tableName)
            Dim rowCount As Integer = table.GetRowCount()
            Dim items As IEnumerable(Of Integer)
            ' Header style 0 skips row 0 and reads the remaining rows top-down; any other style
            ' skips the last row and reads the rest bottom-up. Example: with 4 rows, style 0 reads
            ' rows 1, 2 and 3, and any other style reads 2, 1 and 0.
            If table.GetHeaderStyle() = 0 Then
                items = Enumerable.Range(1, rowCount - 1)
            Else
                items = Enumerable.Reverse(Enumerable.Range(0, rowCount - 1))
            End If
            Dim colCount As Integer = table.GetColumnCount()
            For Each r In items
                Dim ri As New RevisionInfo

                For c As Integer = 0 To colCount - 1
                    Dim celltext As String = String.Empty
                    table.GetCellText(r, c, celltext)
                    ' Columns are mapped by their type, not their position. Other column types are
                    ' ignored, and a type that is absent leaves its field at the default.
                    Select Case table.GetColumnType(c)
                        Case Global.SolidWorks.Interop.swdocumentmgr.SwDmColumnType.swDmColumnTypeDate
                            ri.DateCreated = celltext
                        Case Global.SolidWorks.Interop.swdocumentmgr.SwDmColumnType.swDmColumnTypeRevision
                            ri.Name = celltext
                        Case Global.SolidWorks.Interop.swdocumentmgr.SwDmColumnType.swDmColumnTypeUser
                            ri.UserName = celltext
                        Case Global.SolidWorks.Interop.swdocumentmgr.SwDmColumnType.swDmColumnTypeDescription
                            ri.Description = celltext
                    End Select
                Next

                Yield ri
            Next
        Next
    End Function

    ''' <summary>
    ''' Exports the document's XML to a temporary file and reads it forward once. The first swFile
    ''' element supplies an id, and the reader then looks for the first swModel whose swFileRef
    ''' equals that id. It yields name-number strings for the swReference elements that follow,
    ''' stopping at the first other start element. Example: swName Bolt with swReferenceNumber 3
    ''' yields Bolt-3.
    ''' </summary>
    Public Iterator Function ReadComponentNames() As IEnumerable(Of String)
        If _document Is Nothing Then Exit Function
        Dim returnXmlStreamStatus As Global.SolidWorks.Interop.swdocumentmgr.SwDmXmlDataError
        Dim filePath As String = Path.GetTempFileName()
        ' Finally deletes the temporary file even when enumeration stops early, because disposing
        ' the iterator runs it. A non-zero export status ends the enumeration with no items.
        Try
            _document.GetXmlStream(filePath, returnXmlStreamStatus)
            If returnXmlStreamStatus <> 0 Then
                Exit Function
            End If
            Using reader As XmlReader = XmlReader.Create(filePath)
                Dim swFileId As Integer? = Nothing
                While reader.Read()
                    If reader.IsStartElement() AndAlso reader.Name = "swFile" Then
                        ' Integer.Parse throws when the id attribute is missing or not numeric,
                        ' which ends the enumeration with that exception.
                        swFileId = Integer.Parse(reader.GetAttribute("id"))
                        Exit While
                    End If
                End While
                If Not swFileId.HasValue Then Exit Function
                Dim isSectionModel As Boolean = False
                While reader.Read()
                    If reader.IsStartElement() AndAlso reader.Name = "swModel" Then

                        If Integer.Parse(reader.GetAttribute("swFileRef")) = swFileId.Value Then
                            isSectionModel = True
                            Exit While
                        End If
                    End If
                End While

                If Not isSectionModel Then Exit Function

                While reader.Read()
                    If reader.IsStartElement() Then
                        Select Case reader.Name
                            Case "swReference"
                                Dim swName As String = reader.GetAttribute("swName")
                                Dim swReferenceNumber As String = reader.GetAttribute("swReferenceNumber")
                                Yield String.Format("{0}-{1}", swName, swReferenceNumber)
                            Case Else
                                Exit While
                        End Select
                    End If
                End While
            End Using
        Finally
            File.Delete(filePath)
        End Try
        Return
    End Function

End Class
