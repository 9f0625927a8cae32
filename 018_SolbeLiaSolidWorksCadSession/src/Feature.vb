' Wraps native SolidWorks features for the CAD session and turns native selections into
' CAD-neutral selection descriptions. Feature holds the native feature object and caches its name.
' It builds a persistent identifier through its owning document only when first asked, and it maps
' cut list folders to the neutral cut list kinds. For selections, a caller fills a
' SelectionParameters object and passes it, with a requested selection-type mask, to
' SelectionInfoProvider, which tries filter definitions in a fixed order from most specific to the
' catch-all. Each filter checks that the native selection type is one it accepts, reads names,
' paths and configurations from the native objects, and builds a SelectionInfo whose type combines
' its own flag with a document-kind flag; the shared parameters object can be changed by a filter
' during this walk.
Imports System.Collections.Generic
Imports Cad = SolbeLia.Cad
Imports ICad = SolbeLia.Interfaces.Cad
Imports ICadCommon = SolbeLia.Interfaces.Common
Imports SwCommon = SolbeLia.SolidWorks.Common
Imports SolbeLia.SolidWorks.FileSystem
Imports SolbeLia.Library.Common
Imports SolbeLia.SolidWorks.PdmEnterprise

Imports SWspconst = SolidWorks.Interop.swconst
Imports SW = SolidWorks.Interop.sldworks

Namespace SolbeLia.SolidWorks.CadSession
    ''' <summary>
    ''' Implementation of a feature in a CadSession for SolidWorks.
    ''' </summary>
    Public Class Feature
        Inherits Cad.Feature

        ''' <summary>
        ''' Native feature wrapped by this object. Dispose clears it; after that, NativeIdentifier
        ''' can only return a value already cached and CutListItemType reports NoCutList.
        ''' </summary>
        Private _feature As SW.Feature
        ''' <summary>
        ''' Captured at construction and updated by Rename, so GetName keeps answering without
        ''' touching the native object; stays Nothing when constructed with no native feature.
        ''' </summary>
        Private _name As String
        ''' <summary>
        ''' Built on first use by NativeIdentifier and cached; set only when the persist reference
        ''' call returns an array.
        ''' </summary>
        Private _nativeId As NativeIdentifier

        ''' <summary>
        ''' Creates a feature owned directly by a document. A Nothing native feature is accepted;
        ''' the name is then left unset and GetName falls back to the base class.
        ''' </summary>
        Friend Sub New(ByVal parentDocument As ICad.IDocument, ByVal feature As SW.Feature)
            MyBase.New(parentDocument)
            _feature = feature

            If _feature IsNot Nothing Then
                _name = feature.Name
            End If
        End Sub

        ''' <summary>
        ''' Same as the document overload, but the wrapper is attached under a parent feature; name
        ''' handling is identical.
        ''' </summary>
        Friend Sub New(ByVal parentFeature As ICad.IFeature, ByVal feature As SW.Feature)
            MyBase.New(parentFeature)
            _feature = feature

            If _feature IsNot Nothing Then
                _name = feature.Name
            End If
        End Sub

        Friend ReadOnly Property NativeFeature As SW.Feature
            Get
                Return _feature
            End Get
        End Property

        ''' <summary>
        ''' The base rename runs first and the cached name is updated only after it returns, so an
        ''' exception there leaves the old name in place.
        ''' </summary>
        Public Overrides Sub Rename(ByVal newName As String)
            MyBase.Rename(newName)
            _name = newName
        End Sub

        ''' <summary>
        ''' Prefers the cached name; the base result is used only when no native name was captured
        ''' or Rename stored Nothing.
        ''' </summary>
        Protected Overrides Function GetName() As String
            If _name Is Nothing Then
                Return MyBase.GetName()
            End If

            Return _name
        End Function

        ''' <summary>
        ''' Base disposal runs before the native reference is dropped; afterwards NativeFeature
        ''' returns Nothing.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
            _feature = Nothing
        End Sub

        ''' <summary>
        ''' On first access, asks the owning document's model extension for a persistent reference
        ''' to the feature and caches the wrapped result. Document must be this session's Document
        ''' type, since it is cast to reach NativeDocument. If the reference call yields Nothing,
        ''' nothing is cached and the next access tries again.
        ''' </summary>
        Public Overrides ReadOnly Property NativeIdentifier As Object
            Get
                If _nativeId Is Nothing And NativeFeature IsNot Nothing Then
                    Dim arrayRef As Array
                    arrayRef = CType(CType(Document, Document).NativeDocument, SW.IModelDoc2).Extension.GetPersistReference3(NativeFeature)

                    If arrayRef IsNot Nothing Then
                        _nativeId = New NativeIdentifier(arrayRef)
                    End If
                End If

                Return _nativeId
            End Get
        End Property

        ''' <summary>
        ''' Maps the native cut list folder type to the neutral enum. A disposed feature, a Type
        ''' other than CutListItem, a specific feature that is not a BodyFolder, or an unmatched
        ''' native type all give NoCutList.
        ''' </summary>
        Public Overrides ReadOnly Property CutListItemType As ICad.CutListItemType
            Get
                If NativeFeature Is Nothing Then
                    Return ICad.CutListItemType.NoCutList
                End If

                If Type = ICad.FeatureType.CutListItem Then
                    Dim bodyFolder As SW.BodyFolder
                    bodyFolder = TryCast(NativeFeature.GetSpecificFeature2(), SW.BodyFolder)

                    If bodyFolder Is Nothing Then
                        Return ICad.CutListItemType.NoCutList
                    End If

                    ' Only the weldment, solid body and sheet metal folder types have neutral
                    ' counterparts; any other value falls to NoCutList.
                    Select Case CType(bodyFolder.GetCutListType(), SWspconst.swCutListType_e)
                        Case SWspconst.swCutListType_e.swWeldmentCutlist
                            Return ICad.CutListItemType.Weldment
                        Case SWspconst.swCutListType_e.swSolidbodyCutList
                            Return ICad.CutListItemType.CutList
                        Case SWspconst.swCutListType_e.swSheetmetalCutlist
                            Return ICad.CutListItemType.SheetMetal
                        Case Else
                            Return ICad.CutListItemType.NoCutList
                    End Select
                End If

                Return ICad.CutListItemType.NoCutList
            End Get
        End Property
    End Class

#Region "iSelectionInfo"
    ''' <summary>
    ''' Data bag the caller fills from one native selection and hands to each filter tried.
    ''' ComponentSelectionFilter can overwrite SelectedObjectsComponent while handling a drawing
    ''' component, and that change stays visible to whoever holds this object afterwards.
    ''' </summary>
    Friend Class SelectionParameters
        Friend SelectedObject As Object
        Friend ModelDoc As SW.ModelDoc2
        Friend SwSelectionType As SWspconst.swSelectType_e
        Friend SelectedObjectsComponent As SW.Component2
        Friend SelectedObjectsDrawingView As SW.View
        Friend SelectedFeature As SW.Feature
        Friend NativeIdentifier As NativeIdentifier

    End Class

    ''' <summary>
    ''' Registry of filter definitions keyed by the neutral selection type each one produces.
    ''' </summary>
    Friend Class SelectionFilterList
        Inherits Dictionary(Of ICad.SelectionType, SelectionFilterDefinition)


    End Class

    ''' <summary>
    ''' Turns one native selection into an ISelectionInfo by trying registered filters from most
    ''' specific to most general.
    ''' </summary>
    Friend Class SelectionInfoProvider

        ''' <summary>
        ''' Holds one filter per selection type. Every type placed in _filteringOrder is registered
        ''' here, so the dictionary lookup in CreateSelectionInfo always finds an entry.
        ''' </summary>
        Private _filters As New SelectionFilterList
        ''' <summary>
        ''' Order of attempts; the first filter that yields a result of known type ends the search.
        ''' </summary>
        Private _filteringOrder As New List(Of ICad.SelectionType)


        ''' <summary>
        ''' The catch-all filter is registered under -1, which has every bit set. It therefore
        ''' passes the flag test in CreateSelectionInfo only when the requested mask is itself -1.
        ''' </summary>
        Public Sub New()

            ' Register the default filter defs
            _filters.Add(CType(-1, ICad.SelectionType), New WhatEverSelectionFilter())
            _filters.Add(ICad.SelectionType.Document, New DocumentSelectionFilter())
            _filters.Add(ICad.SelectionType.Component, New ComponentSelectionFilter())
            _filters.Add(ICad.SelectionType.CutListItem, New CutListItemSelectionFilter())
            _filters.Add(ICad.SelectionType.Feature, New FeatureSelectionFilter())
            _filters.Add(ICad.SelectionType.GeometricEntity, New GeometricEntitySelectionFilter())
            _filters.Add(ICad.SelectionType.Parameter, New ParamaterSelectionFilter())
            _filters.Add(ICad.SelectionType.DrawingView, New DrawingViewSelectionFilter())
            _filters.Add(ICad.SelectionType.DrawingSheet, New DrawingSheetSelectionFilter())

            ' The most distant subtypes wins
            _filteringOrder.Add(ICad.SelectionType.DrawingSheet)
            _filteringOrder.Add(ICad.SelectionType.DrawingView)
            _filteringOrder.Add(ICad.SelectionType.GeometricEntity)
            _filteringOrder.Add(ICad.SelectionType.Parameter)
            _filteringOrder.Add(ICad.SelectionType.Feature)
            _filteringOrder.Add(ICad.SelectionType.CutListItem)
            _filteringOrder.Add(ICad.SelectionType.Component)
            _filteringOrder.Add(ICad.SelectionType.Document)

            ' The most abstract type must be the last one
            _filteringOrder.Add(CType(-1, ICad.SelectionType))

        End Sub

        ''' <summary>
        ''' The requested type is treated as a flag mask, and a registered type is tried only when
        ''' all of its bits are in selectionFilter. The filter receives the registered type itself,
        ''' not the full mask, so its own exact-equality IsValid check passes and only the native
        ''' selection type decides. Example: for a request of Component Or Document, Component is
        ''' tried before Document; if Component returns a known-type result, Document is never
        ''' asked.
        ''' </summary>
        Friend Function CreateSelectionInfo(selectionFilter As ICad.SelectionType, params As SelectionParameters) As ICad.ISelectionInfo

            Dim selectionInfo As ICad.ISelectionInfo = Nothing

            For Each validFilterType As ICad.SelectionType In _filteringOrder
                If (selectionFilter And validFilterType) = validFilterType Then
                    selectionInfo = _filters(validFilterType).CreateSelectionInfo(validFilterType, params)
                    ' A Nothing or Unknown-typed result does not stop the loop, and it overwrites
                    ' any earlier result. If no filter succeeds, the return value is whatever the
                    ' last tried filter gave.
                    If selectionInfo IsNot Nothing AndAlso Not selectionInfo.Type = ICad.SelectionType.Unknown Then
                        Exit For
                    End If
                End If
            Next

            Return selectionInfo
        End Function

    End Class

    ''' <summary>
    ''' Base for one filter: the neutral type it produces plus the native selection types it
    ''' accepts. Subclasses fill ValidSourceTypes in their constructors and override
    ''' CreateSelectionInfo; this base version returns Nothing.
    ''' </summary>
    Friend Class SelectionFilterDefinition

        Private _validSourceTypes As List(Of SWspconst.swSelectType_e)
        Private _selectionFilter As ICad.SelectionType

        Public Sub New(ByVal selectionFilter As ICad.SelectionType)
            Me._selectionFilter = selectionFilter
            _validSourceTypes = New List(Of SWspconst.swSelectType_e)()
        End Sub

        ''' <summary>
        ''' Combines all accepted native types with bitwise Or, starting from zero, so an empty list
        ''' yields 0.
        ''' </summary>
        Friend ReadOnly Property ValidSourceType() As SWspconst.swSelectType_e
            Get
                Dim swSelectType As SWspconst.swSelectType_e
                For Each filter As SWspconst.swSelectType_e In ValidSourceTypes
                    swSelectType = swSelectType Or filter
                Next
                Return swSelectType
            End Get
        End Property

        ''' <summary>
        ''' Returns the backing list itself; subclass constructors add to it directly.
        ''' </summary>
        Friend ReadOnly Property ValidSourceTypes As List(Of SWspconst.swSelectType_e)
            Get
                Return _validSourceTypes
            End Get
        End Property

        Friend Overridable ReadOnly Property SelectionFilter() As ICad.SelectionType
            Get
                Return Me._selectionFilter
            End Get
        End Property

        ''' <summary>
        ''' True only when the requested type equals this filter's own type exactly, with no flag
        ''' matching, and the native type is in the accepted list.
        ''' </summary>
        Friend Overridable Function IsValid(ByVal selectionFilter As ICad.SelectionType, ByVal swSelectionType As SWspconst.swSelectType_e) As Boolean
            If Me._selectionFilter <> selectionFilter Then
                Return False
            End If
            Return ValidSourceTypes.Contains(swSelectionType)
        End Function

        Friend Overridable Function CreateSelectionInfo(selectionFilter As ICad.SelectionType, params As SelectionParameters) As ICad.ISelectionInfo
            Return Nothing
        End Function

        ''' <summary>
        ''' A saved document gives its full path. An unsaved one gives its title; if the title
        ''' already has an extension it is returned as is. Otherwise the native extension for the
        ''' document type is appended, e.g. an unsaved part titled Part1 becomes Part1.SLDPRT. A
        ''' title without an extension on any other document type comes back unchanged.
        ''' </summary>
        Protected Function GetModelName(ByVal modelDoc As SW.ModelDoc2) As String
            Dim modelName As String = modelDoc.GetPathName()
            If modelName.Equals(String.Empty) Then
                modelName = modelDoc.GetTitle()

                If Not IO.Path.GetExtension(modelName).Equals(String.Empty) Then
                    Return modelName
                End If

                Select Case modelDoc.GetType()
                    Case SWspconst.swDocumentTypes_e.swDocPART
                        modelName += ".SLDPRT"
                        Exit Select
                    Case SWspconst.swDocumentTypes_e.swDocASSEMBLY
                        modelName += ".SLDASM"
                        Exit Select
                    Case SWspconst.swDocumentTypes_e.swDocDRAWING
                        modelName += ".SLDDRW"
                        Exit Select
                End Select
            End If

            Return modelName
        End Function

    End Class

    ''' <summary>
    ''' Catch-all filter. It accepts component and body-feature selections and reports only the
    ''' model name, with type -1.
    ''' </summary>
    Friend Class WhatEverSelectionFilter
        Inherits SelectionFilterDefinition

        Public Sub New()
            MyBase.New(CType(-1, ICad.SelectionType))

            ValidSourceTypes.Add(SWspconst.swSelectType_e.swSelCOMPONENTS)
            ValidSourceTypes.Add(SWspconst.swSelectType_e.swSelBODYFEATURES)

        End Sub
        Friend Overrides Function CreateSelectionInfo(selectionFilter As ICad.SelectionType, params As SelectionParameters) As ICad.ISelectionInfo

            If Not IsValid(selectionFilter, params.SwSelectionType) Then
                Return Nothing
            End If

            Dim owner As String = String.Empty
            Dim modelConfig As String = String.Empty
            Dim hostModelPath As String = String.Empty
            Dim hostPartsConfig As String = String.Empty
            Dim name As String = String.Empty
            ' -1 marks the result as the catch-all type; every field except the model path stays
            ' empty.
            Dim filterType As ICad.SelectionType = -1

            Dim modelPath As String = GetModelName(params.ModelDoc)

            Return New ICad.SelectionInfo _
                    (filterType, modelPath, owner, hostPartsConfig, hostModelPath, name, modelConfig, String.Empty, String.Empty)

        End Function

    End Class

    ''' <summary>
    ''' Describes the document in which a component selection was made.
    ''' </summary>
    Friend Class DocumentSelectionFilter
        Inherits SelectionFilterDefinition

        Public Sub New()
            MyBase.New(ICad.SelectionType.Document)

            ValidSourceTypes.Add(SWspconst.swSelectType_e.swSelCOMPONENTS)

        End Sub

        Friend Overrides Function CreateSelectionInfo(selectionFilter As ICad.SelectionType, params As SelectionParameters) As ICad.ISelectionInfo

            If Not IsValid(selectionFilter, params.SwSelectionType) Then
                Return Nothing
            End If

            Dim owner As String = String.Empty
            Dim modelConfig As String = String.Empty
            Dim hostModelPath As String = String.Empty
            Dim hostPartsConfig As String = String.Empty
            Dim name As String = String.Empty
            ' Starts at 0. It gains the Document bit only when a model name was found, and the
            ' Select below adds one document-kind bit.
            Dim filterType As ICad.SelectionType = 0

            Dim modelPath As String = GetModelName(params.ModelDoc)

            ' hostModelPath takes the document title and modelConfig the active configuration
            ' name; with no active configuration, modelConfig stays empty.
            If Not String.IsNullOrEmpty(modelPath) Then
                filterType = ICad.SelectionType.Document
                hostModelPath = params.ModelDoc.GetTitle()
                Dim config = CType(params.ModelDoc.GetActiveConfiguration(), SW.Configuration)
                If config IsNot Nothing Then
                    modelConfig = config.Name
                End If
            End If

            ' Example: a named assembly yields Document Or Assembly. A document type other than
            ' the three listed adds no kind bit.
            Select Case params.ModelDoc.GetType
                Case CInt(SWspconst.swDocumentTypes_e.swDocASSEMBLY)
                    filterType = filterType Or ICad.SelectionType.Assembly
                    Exit Select
                Case CInt(SWspconst.swDocumentTypes_e.swDocDRAWING)
                    filterType = filterType Or ICad.SelectionType.Drawing
                    Exit Select
                Case CInt(SWspconst.swDocumentTypes_e.swDocPART)
                    filterType = filterType Or ICad.SelectionType.Part
                    Exit Select
            End Select

            Return New ICad.SelectionInfo _
                (filterType, modelPath, owner, hostPartsConfig, hostModelPath, name, modelConfig, String.Empty, String.Empty)

        End Function

    End Class

    Friend Class ComponentSelectionFilter
        Inherits SelectionFilterDefinition

        ''' <summary>
        ''' Faces and edges are also accepted by GeometricEntitySelectionFilter, which comes earlier
        ''' in the provider's order. When both types are requested, a face or edge is therefore
        ''' described as geometry first.
        ''' </summary>
        Public Sub New()
            MyBase.New(ICad.SelectionType.Component)

            ValidSourceTypes.Add(SWspconst.swSelectType_e.swSelCOMPONENTS)
            ValidSourceTypes.Add(SWspconst.swSelectType_e.swSelDRAWINGVIEWS)
            ValidSourceTypes.Add(SWspconst.swSelectType_e.swSelFACES)
            ValidSourceTypes.Add(SWspconst.swSelectType_e.swSelEDGES)

        End Sub

        Friend Overrides Function CreateSelectionInfo(selectionFilter As ICad.SelectionType, params As SelectionParameters) As ICad.ISelectionInfo

            ' Unlike the other filters, a selection whose native type is not accepted still
            ' proceeds when a component is attached to it.
            Dim isSelectionValid As Boolean = False
            If Not IsValid(selectionFilter, params.SwSelectionType) Then
                isSelectionValid = False
                If params.SelectedObjectsComponent IsNot Nothing Then
                    isSelectionValid = True
                End If
            Else : isSelectionValid = True
            End If

            If Not isSelectionValid Then
                Return Nothing
            End If

            Dim owner As String = String.Empty
            Dim hostModelPath As String = String.Empty
            Dim hostPartsConfig As String = String.Empty
            Dim name As String = String.Empty
            Dim compRefConfig As String = String.Empty
            Dim compRefModelPath As String = String.Empty
            Dim filterType As ICad.SelectionType = 0

            ' Never filled here; it is passed on empty.
            Dim lNameSheet As String = String.Empty

            ' Starts from the caller's identifier; the component branch under Case Else can
            ' replace it with one computed for the component itself.
            Dim nativeId As String = String.Empty
            If params.NativeIdentifier IsNot Nothing Then
                nativeId = params.NativeIdentifier.ToString()
            End If

            Select Case params.SwSelectionType

                Case SWspconst.swSelectType_e.swSelCOMPONENTS
                    ' In a drawing, the selected object is expected to be a DrawingComponent.
                    ' Anything else leaves filterType at 0 with only the host path set.
                    If params.ModelDoc.GetType() = CInt(SWspconst.swDocumentTypes_e.swDocDRAWING) Then
                        hostModelPath = GetModelName(params.ModelDoc)
                        hostPartsConfig = String.Empty
                        If (params.SelectedObject IsNot Nothing) Then
                            Dim dwComponent = TryCast(params.SelectedObject, SW.DrawingComponent)
                            If dwComponent IsNot Nothing Then
                                filterType = ICad.SelectionType.Component
                                name = dwComponent.Name

                                ' Reading ComponentReference through a missing underlying
                                ' Component raises NullReferenceException; it is caught and the
                                ' value left Nothing.
                                Try
                                    compRefConfig = dwComponent.Component.ComponentReference
                                Catch ex As NullReferenceException
                                    compRefConfig = Nothing
                                End Try

                                ' The root drawing component takes owner and configuration from
                                ' its view. A child component supplies its own path and referenced
                                ' configuration.
                                If dwComponent.IsRoot() Then
                                    owner = dwComponent.View.GetReferencedModelName()
                                    compRefModelPath = dwComponent.View.ReferencedConfiguration
                                Else
                                    owner = dwComponent.Component.GetPathName()

                                    ' Stores the underlying component back into the shared
                                    ' parameters, so the caller sees it after this call returns.
                                    params.SelectedObjectsComponent = dwComponent.Component
                                    compRefModelPath = dwComponent.Component.ReferencedConfiguration

                                End If
                            End If
                        End If
                    Else
                        ' Outside drawings, a caller-provided component is required; without it
                        ' filterType stays 0.
                        If (params.SelectedObjectsComponent IsNot Nothing) Then
                            filterType = ICad.SelectionType.Component
                            name = params.SelectedObjectsComponent.GetSelectByIDString()
                            owner = params.SelectedObjectsComponent.GetPathName()
                            ' if it has a parent then use the parents name
                            Dim parent As SW.Component2 = params.SelectedObjectsComponent.GetParent()
                            ' A top-level component is described against the open document and its
                            ' active configuration. A nested one is described against its parent
                            ' component's path and referenced configuration.
                            If parent Is Nothing Then
                                hostModelPath = GetModelName(params.ModelDoc)
                                hostPartsConfig = params.ModelDoc.ConfigurationManager.ActiveConfiguration.Name
                            Else
                                hostModelPath = parent.GetPathName()
                                hostPartsConfig = parent.ReferencedConfiguration
                            End If

                            compRefConfig = params.SelectedObjectsComponent.ComponentReference
                            compRefModelPath = params.SelectedObjectsComponent.ReferencedConfiguration

                        End If
                    End If
                    Exit Select
                ' Covers drawing views, faces and edges, and any native type that got through only
                ' because a component was attached.
                Case Else
                    ' With no component, a selected drawing view stands in. Its referenced model
                    ' name becomes the name, and its referenced document's path becomes the owner
                    ' when the view returns a document.
                    If params.SelectedObjectsComponent Is Nothing Then
                        hostModelPath = GetModelName(params.ModelDoc)
                        hostPartsConfig = String.Empty
                        If params.SelectedObjectsDrawingView IsNot Nothing Then
                            filterType = ICad.SelectionType.Component
                            name = params.SelectedObjectsDrawingView.GetReferencedModelName()

                            If params.SelectedObjectsDrawingView.ReferencedDocument IsNot Nothing Then
                                owner = params.SelectedObjectsDrawingView.ReferencedDocument.GetPathName()
                            End If
                            compRefModelPath = params.SelectedObjectsDrawingView.ReferencedConfiguration

                        End If
                    Else
                        ' Use GetSelectByIDString to conform to Symbols feature ID.
                        filterType = ICad.SelectionType.Component
                        name = params.SelectedObjectsComponent.GetSelectByIDString()
                        owner = params.SelectedObjectsComponent.GetPathName()
                        Dim parent As SW.Component2 = params.SelectedObjectsComponent.GetParent()

                        If parent Is Nothing Then
                            hostModelPath = GetModelName(params.ModelDoc)
                            ' A drawing, or a missing document, has no active configuration to
                            ' report, so the host configuration is left empty.
                            If params.ModelDoc Is Nothing OrElse params.ModelDoc.GetType = CInt(SWspconst.swDocumentTypes_e.swDocDRAWING) Then

                                hostPartsConfig = String.Empty
                            Else : hostPartsConfig = params.ModelDoc.ConfigurationManager.ActiveConfiguration.Name
                            End If
                        Else
                            hostModelPath = parent.GetPathName()
                            hostPartsConfig = parent.ReferencedConfiguration
                        End If

                        compRefConfig = params.SelectedObjectsComponent.ComponentReference
                        compRefModelPath = params.SelectedObjectsComponent.ReferencedConfiguration

                        ' Falls back to the drawing view's referenced configuration when the
                        ' component reports none.
                        If String.IsNullOrEmpty(compRefModelPath) And params.SelectedObjectsDrawingView IsNot Nothing Then
                            compRefModelPath = params.SelectedObjectsDrawingView.ReferencedConfiguration
                        End If

                        ' Recomputes the identifier for the component itself; if the call returns
                        ' Nothing, the caller's identifier string is kept.
                        Dim arrayRef As Array = params.ModelDoc.Extension.GetPersistReference3(params.SelectedObjectsComponent)

                        If arrayRef IsNot Nothing Then
                            nativeId = New NativeIdentifier(arrayRef).ToString()
                        End If
                    End If
                    Exit Select
            End Select

            ' Adds a document-kind bit from the owner's extension, ignoring case. For example, an
            ' owner ending in .sldasm gives Component Or Assembly. An empty owner has no extension
            ' and adds nothing.
            Select Case System.IO.Path.GetExtension(owner).ToUpper
                Case ".SLDPRT"
                    filterType = filterType Or ICad.SelectionType.Part
                    Exit Select
                Case ".SLDASM"
                    filterType = filterType Or ICad.SelectionType.Assembly
                    Exit Select
                Case ".SLDDRW"
                    filterType = filterType Or ICad.SelectionType.Drawing
                    Exit Select
            End Select

            ' This call uses the ten-argument constructor; each value's meaning comes from its
            ' position, not from the local variable names.
            Return New ICad.SelectionInfo _
                (filterType, hostModelPath, owner, lNameSheet, name, nativeId, compRefModelPath, String.Empty, compRefConfig, hostPartsConfig)

        End Function

    End Class

    ''' <summary>
    ''' Accepts only the native selection type given by the number 107 and reports the selected
    ''' feature together with its owning feature.
    ''' </summary>
    Friend Class CutListItemSelectionFilter
        Inherits SelectionFilterDefinition
        Public Sub New()
            MyBase.New(ICad.SelectionType.CutListItem)

            ValidSourceTypes.Add(CType(107, SWspconst.swSelectType_e))

        End Sub
        Friend Overrides Function CreateSelectionInfo(selectionFilter As ICad.SelectionType, params As SelectionParameters) As ICad.ISelectionInfo

            If Not IsValid(selectionFilter, params.SwSelectionType) Then
                Return Nothing
            End If

            Dim owner As String = String.Empty
            Dim modelConfig As String = String.Empty
            Dim hostModelPath As String = String.Empty
            Dim hostPartsConfig As String = String.Empty
            Dim nativeId As String = String.Empty
            Dim filterType As ICad.SelectionType = 0

            If params.NativeIdentifier IsNot Nothing Then
                nativeId = params.NativeIdentifier.ToString()
            End If

            Select Case params.SwSelectionType

                Case CType(107, SWspconst.swSelectType_e)
                    filterType = ICad.SelectionType.CutListItem
                    ' SelectedObject must be an SW.Feature, or the cast throws. The selected
                    ' feature's name goes into hostPartsConfig and its owner feature's name into
                    ' hostModelPath.
                    Dim selFeature As SW.Feature = CType(params.SelectedObject, SW.Feature)
                    Dim ownerFeature As SW.Feature = selFeature.GetOwnerFeature()
                    hostPartsConfig = selFeature.Name
                    hostModelPath = ownerFeature.Name
                    Exit Select
            End Select

            ' The model name comes from the attached component's own document when a component is
            ' present, otherwise from the open document.
            Return New ICad.SelectionInfo _
                (filterType, GetModelName(If(params.SelectedObjectsComponent Is Nothing, params.ModelDoc, CType(params.SelectedObjectsComponent.GetModelDoc2(), SW.ModelDoc2))), owner, hostModelPath, hostPartsConfig, nativeId, modelConfig, String.Empty, String.Empty)

        End Function
    End Class

    ''' <summary>
    ''' Reports a selected dimension as a parameter, with its full name and its value as text.
    ''' </summary>
    Friend Class ParamaterSelectionFilter
        Inherits SelectionFilterDefinition

        Public Sub New()
            MyBase.New(ICad.SelectionType.Parameter)

            ValidSourceTypes.Add(SWspconst.swSelectType_e.swSelDIMENSIONS)

        End Sub

        Friend Overrides Function CreateSelectionInfo(selectionFilter As ICad.SelectionType, params As SelectionParameters) As ICad.ISelectionInfo

            If Not IsValid(selectionFilter, params.SwSelectionType) Then
                Return Nothing
            End If

            Dim owner As String = String.Empty
            Dim hostModelPath As String = String.Empty
            Dim hostPartsConfig As String = String.Empty
            Dim compRefModelPath As String = String.Empty
            Dim nativeId As String = String.Empty
            Dim filterType As ICad.SelectionType = 0
            Dim paramName As String = String.Empty
            Dim value As String = String.Empty

            If params.NativeIdentifier IsNot Nothing Then
                nativeId = params.NativeIdentifier.ToString()
            End If

            Select Case params.SwSelectionType

                Case SWspconst.swSelectType_e.swSelDIMENSIONS
                    filterType = ICad.SelectionType.Parameter
                    ' SelectedObject is treated as a DisplayDimension; its underlying Dimension
                    ' supplies both the name and the value.
                    Dim swDimension As SW.Dimension = CType(CType(params.SelectedObject, SW.DisplayDimension).GetDimension(), SW.Dimension)
                    paramName = swDimension.FullName()
                    ' Formatted with two decimals in the current culture, e.g. 0.0254 becomes
                    ' 0.03, or 0,03 where the comma is the decimal separator.
                    value = String.Format("{0:0.00}", swDimension.Value())
                    Exit Select
            End Select

            ' Dimensions are the only accepted native type, so by this point the case above has
            ' always run and filterType is Parameter.
            hostModelPath = GetModelName(params.ModelDoc)

            Return New ICad.SelectionInfo _
                (filterType, hostModelPath, owner, hostPartsConfig, paramName, nativeId, compRefModelPath, value, String.Empty)

        End Function
    End Class

    ''' <summary>
    ''' Reports an edge, face or vertex selection by kind only, together with the host document
    ''' name; no entity identifier is produced.
    ''' </summary>
    Friend Class GeometricEntitySelectionFilter
        Inherits SelectionFilterDefinition

        Public Sub New()
            MyBase.New(ICad.SelectionType.GeometricEntity)

            ValidSourceTypes.Add(SWspconst.swSelectType_e.swSelEDGES)
            ValidSourceTypes.Add(SWspconst.swSelectType_e.swSelFACES)
            ValidSourceTypes.Add(SWspconst.swSelectType_e.swSelVERTICES)

        End Sub

        Friend Overrides Function CreateSelectionInfo(selectionFilter As ICad.SelectionType, params As SelectionParameters) As ICad.ISelectionInfo

            If Not IsValid(selectionFilter, params.SwSelectionType) Then
                Return Nothing
            End If

            Dim owner As String = String.Empty
            Dim modelConfig As String = String.Empty
            Dim hostModelPath As String = String.Empty
            Dim hostPartsConfig As String = String.Empty
            Dim name As String = String.Empty
            Dim compRefModelPath As String = String.Empty
            Dim filterType As ICad.SelectionType = 0

            ' Every accepted native type has a case here, so once IsValid has passed, filterType
            ' is always GeometricEntity and the kind string is set.
            Select Case params.SwSelectionType
                Case SWspconst.swSelectType_e.swSelEDGES
                    filterType = ICad.SelectionType.GeometricEntity
                    hostPartsConfig = "Edge"
                    Exit Select
                Case SWspconst.swSelectType_e.swSelFACES
                    filterType = ICad.SelectionType.GeometricEntity
                    hostPartsConfig = "Face"
                    Exit Select
                Case SWspconst.swSelectType_e.swSelVERTICES
                    filterType = ICad.SelectionType.GeometricEntity
                    hostPartsConfig = "Vertex"
                    Exit Select
            End Select

            hostModelPath = GetModelName(params.ModelDoc)

            ' The kind string held in hostPartsConfig is passed in the fifth position, and
            ' modelConfig stays empty in the fourth.
            Return New ICad.SelectionInfo _
                (filterType, hostModelPath, owner, modelConfig, hostPartsConfig, name, compRefModelPath, String.Empty, String.Empty)

        End Function

    End Class
#End Region


End Namespace
