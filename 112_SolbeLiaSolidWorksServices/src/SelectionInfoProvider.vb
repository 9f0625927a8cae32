' Turns a single SolidWorks selection into an ISelectionInfo by running it through a fixed chain
' of filter objects. The caller packs the selection into a SelectionParameters object and passes a
' SelectionType bit set. SelectionInfoProvider tries each requested filter type in its own order
' and keeps the first result whose type is not Unknown. Each filter derives from
' SelectionFilterDefinition, which holds the SolidWorks selection types it accepts and a shared
' helper that names the model document. All filters in one pass read the same parameters object,
' so a change one filter makes to it is seen by the filters tried after it.
Imports SolbeLia.Interfaces
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

''' <summary>
''' Carries one selection's SolidWorks objects into the filters. Any field may be Nothing, and
''' ComponentSelectionFilter can overwrite SelectedObjectsComponent, so the object may change once
''' it is handed to CreateSelectionInfo.
''' </summary>
Friend Class SelectionParameters
    Friend SelectedObject As Object
    Friend ModelDoc As ModelDoc2
    Friend SwSelectionType As swSelectType_e
    Friend SelectedObjectsComponent As Component2
    Friend SelectedObjectsDrawingView As View
    Friend SelectedFeature As Feature
    Friend NativeIdentifier As NativeIdentifier
End Class

''' <summary>
''' Maps each SelectionType to the filter that handles it. Being a Dictionary, it throws
''' ArgumentException if a second filter is added under the same key.
''' </summary>
Friend Class SelectionFilterList
    Inherits Dictionary(Of SelectionType, SelectionFilterDefinition)
End Class

Friend Class SelectionInfoProvider

    ''' <summary>
    ''' _filters holds one instance per filter type. _filteringOrder alone decides the sequence in
    ''' which they are tried, since dictionary order plays no part.
    ''' </summary>
    Private _filters As SelectionFilterList
    Private _filteringOrder As List(Of SelectionType)

    ''' <summary>
    ''' Every type placed in _filteringOrder must also be registered in _filters, because
    ''' CreateSelectionInfo looks filters up with Item, which throws KeyNotFoundException for a
    ''' missing key.
    ''' </summary>
    Sub New()
        _filters = New SelectionFilterList()
        _filteringOrder = New List(Of SelectionType)()
        _filters.Add(SelectionType.WhatEver, New WhatEverSelectionFilter())
        _filters.Add(SelectionType.Document, New DocumentSelectionFilter())
        _filters.Add(SelectionType.Component, New ComponentSelectionFilter())
        _filters.Add(SelectionType.CutListItem, New CutListItemSelectionFilter())
        _filters.Add(SelectionType.GeometricEntity, New GeometricEntitySelectionFilter())
        _filters.Add(SelectionType.Parameter, New ParamaterSelectionFilter())

        'Specific order of filtering matters here!
        _filteringOrder.Add(SelectionType.GeometricEntity)
        ' Faces and edges are accepted by both the geometric entity filter and the component
        ' filter, so trying GeometricEntity first makes them report as entities when both are
        ' requested. Component comes before Document and WhatEver, which also accept component
        ' selections. Document and WhatEver need little more than the model document, so they act
        ' as fallbacks at the end.
        _filteringOrder.Add(SelectionType.Parameter)
        _filteringOrder.Add(SelectionType.CutListItem)
        _filteringOrder.Add(SelectionType.Component)
        _filteringOrder.Add(SelectionType.Document)
        _filteringOrder.Add(SelectionType.WhatEver)
    End Sub

    ''' <summary>
    ''' The request is treated as a bit set: a filter type runs only when all of its bits are
    ''' present in selectionFilter. The loop stops at the first result that is not Nothing and not
    ''' Unknown. Otherwise the returned value is whatever the last filter tried produced, which can
    ''' be Nothing or an Unknown-typed info; when no requested type appears in the order list the
    ''' result is Nothing.
    ''' </summary>
    Friend Function CreateSelectionInfo(ByVal selectionFilter As SelectionType, ByVal params As SelectionParameters) As ISelectionInfo
        Trace.Indent()
        Dim selectionInfo As ISelectionInfo = Nothing
        Trace.WriteLine("Filtering selections using filtering order:")
        For Each filterType As SelectionType In _filteringOrder
            ' Example: for a face selection with GeometricEntity and Component both requested,
            ' GeometricEntity is tried first. It returns an info typed GeometricEntity and ends
            ' the loop, so the component filter never runs.
            If (selectionFilter And filterType) = filterType Then
                Trace.WriteLine("Filter type: " + filterType.ToString())
                selectionInfo = _filters.Item(filterType).CreateSelectionInfo(filterType, params)
                ' A filter signals no match either by returning Nothing or by returning an info
                ' typed Unknown; both cases move on to the next filter in the order.
                If selectionInfo Is Nothing = False AndAlso selectionInfo.Type <> SelectionType.Unknown Then
                    Trace.WriteLine("Created selection info.")
                    Exit For
                Else
                    Trace.WriteLine("Could not create selection info.")
                End If
            End If
        Next
        Trace.Unindent()
        Return selectionInfo
    End Function

End Class

''' <summary>
''' Base for the filters. It holds the filter type it answers to and the SolidWorks selection types
''' it accepts. Subclasses fill ValidSourceTypes in their constructors and override
''' CreateSelectionInfo.
''' </summary>
Friend Class SelectionFilterDefinition
    Private _validSourceTypes As List(Of swSelectType_e)
    Private _selectionFilter As SelectionType

    Sub New(ByVal filter As SelectionType)
        _selectionFilter = filter
        _validSourceTypes = New List(Of swSelectType_e)()
    End Sub

    ''' <summary>
    ''' Folds all accepted selection types into one value with bitwise Or, starting from the enum's
    ''' default value. With an empty list, that default is returned unchanged.
    ''' </summary>
    Friend ReadOnly Property ValidSourceType As swSelectType_e
        Get
            Dim sourceTypes As swSelectType_e = Nothing
            For Each sourceType As swSelectType_e In ValidSourceTypes
                sourceTypes = sourceTypes Or sourceType
            Next
            Return sourceTypes
        End Get
    End Property

    ''' <summary>
    ''' Returns the live list rather than a copy, which is how subclass constructors add their
    ''' accepted types.
    ''' </summary>
    Friend ReadOnly Property ValidSourceTypes As List(Of swSelectType_e)
        Get
            Return _validSourceTypes
        End Get
    End Property


    Friend Overridable ReadOnly Property SelectionFilter As SelectionType
        Get
            Return _selectionFilter
        End Get
    End Property

    ''' <summary>
    ''' Passes only when the requested filter equals this filter's own type exactly, not merely
    ''' overlapping it, and the selection type is one of the listed sources. The provider always
    ''' passes the matching single type from its order list, so inside the provider only the second
    ''' test can fail.
    ''' </summary>
    Friend Overridable Function IsValid(ByVal requestedFilter As SelectionType, ByVal swSelectionType As swSelectType_e) As Boolean
        If _selectionFilter <> requestedFilter Then
            Return False
        End If
        Return ValidSourceTypes.Contains(swSelectionType)
    End Function

    ''' <summary>
    ''' The base behaviour returns Nothing, which the provider treats as no match before moving on.
    ''' </summary>
    Friend Overridable Function CreateSelectionInfo(ByVal requestedFilter As SelectionType, ByVal params As SelectionParameters) As ISelectionInfo
        Return Nothing
    End Function

    ''' <summary>
    ''' Prefers the saved file path. When the path is empty, the document title is used instead, and
    ''' if the title has no extension one is added from the document type. Example: a document with
    ''' no path, titled Part1 and typed as a part, becomes Part1.SLDPRT; other document types keep
    ''' the bare title.
    ''' </summary>
    Protected Function GetModelName(ByVal modelDoc As ModelDoc2) As String
        Trace.WriteLine("Getting model name...")
        Dim modelName = modelDoc.GetPathName()
        If modelName.Equals(String.Empty) Then
            modelName = modelDoc.GetTitle()
            If IO.Path.GetExtension(modelName).Equals(String.Empty) Then
                Dim swDocumentType As swDocumentTypes_e = modelDoc.GetType()
                Select Case swDocumentType
                    Case swDocumentTypes_e.swDocPART
                        modelName += ".SLDPRT"
                    Case swDocumentTypes_e.swDocASSEMBLY
                        modelName += ".SLDASM"
                    Case swDocumentTypes_e.swDocDRAWING
                        modelName += ".SLDDRW"
                End Select

            End If
        End If
        Return modelName
    End Function

End Class

''' <summary>
''' Catch-all tried last. For a component or body-feature selection it reports only the model name,
''' typed WhatEver, and leaves every other field empty.
''' </summary>
Friend Class WhatEverSelectionFilter
    Inherits SelectionFilterDefinition

    Sub New()
        MyBase.New(SelectionType.WhatEver)
        ValidSourceTypes.Add(swSelectType_e.swSelCOMPONENTS)
        ValidSourceTypes.Add(swSelectType_e.swSelBODYFEATURES)
    End Sub

    Friend Overrides Function CreateSelectionInfo(ByVal requestedFilter As SelectionType, ByVal params As SelectionParameters) As ISelectionInfo
        If IsValid(requestedFilter, params.SwSelectionType) = False Then
            Return Nothing
        End If

        Dim componentFileName As String = String.Empty
        Dim featureName As String
        Dim componentConfiguration As String = String.Empty
        Dim parameterName As String = String.Empty
        Dim groupName As String = String.Empty
        Dim nativeId As String = String.Empty

        Dim resultType As SelectionType = SelectionType.WhatEver

        featureName = GetModelName(params.ModelDoc)
        Return New SelectionInfoBase(resultType, featureName, componentFileName, groupName, parameterName, nativeId, componentConfiguration)
    End Function
End Class

''' <summary>
''' Does not call IsValid, so it answers for any selection type. The result is typed Document only
''' when a model name was found, while the document-type flag is Or-ed in either way.
''' </summary>
Friend Class DocumentSelectionFilter
    Inherits SelectionFilterDefinition

    Sub New()
        MyBase.New(SelectionType.Document)
        ValidSourceTypes.Add(swSelectType_e.swSelCOMPONENTS)
    End Sub

    Friend Overrides Function CreateSelectionInfo(ByVal requestedFilter As SelectionType, ByVal params As SelectionParameters) As ISelectionInfo

        Dim componentFileName As String = String.Empty
        Dim featureName As String
        Dim componentConfiguration As String = String.Empty
        Dim modelTitle As String = String.Empty
        Dim groupName As String = String.Empty
        Dim nativeId As String = String.Empty

        Dim resultType As SelectionType = SelectionType.Unknown

        featureName = GetModelName(params.ModelDoc)
        If String.IsNullOrEmpty(featureName) = False Then
            resultType = SelectionType.Document
            ' The title is passed in the argument position the other filters use for the parameter
            ' or entity name.
            modelTitle = params.ModelDoc.GetTitle()

            'Configuration
            Trace.WriteLine("Getting configuration...")
            ' The configuration name stays empty when the document returns no active
            ' configuration.
            Dim activeConfiguration As Configuration = params.ModelDoc.GetActiveConfiguration()
            If activeConfiguration Is Nothing = False Then
                componentConfiguration = activeConfiguration.Name
            End If
        End If

        'Document Type
        Dim swDocumentType As swDocumentTypes_e = params.ModelDoc.GetType()
        Select Case swDocumentType
            Case swDocumentTypes_e.swDocPART
                resultType = resultType Or SelectionType.Part
            Case swDocumentTypes_e.swDocASSEMBLY
                resultType = resultType Or SelectionType.Assembly
            Case swDocumentTypes_e.swDocDRAWING
                resultType = resultType Or SelectionType.Drawing
        End Select

        Return New SelectionInfoBase(resultType, featureName, componentFileName, groupName, modelTitle, nativeId, componentConfiguration)
    End Function
End Class

Friend Class ComponentSelectionFilter
    Inherits SelectionFilterDefinition

    Sub New()
        MyBase.New(SelectionType.Component)
        ValidSourceTypes.Add(swSelectType_e.swSelCOMPONENTS)
        ValidSourceTypes.Add(swSelectType_e.swSelDRAWINGVIEWS)
        ValidSourceTypes.Add(swSelectType_e.swSelFACES)
        ValidSourceTypes.Add(swSelectType_e.swSelEDGES)
    End Sub

    ''' <summary>
    ''' Accepts a selection when its type is one of the listed sources, or when the caller already
    ''' supplied SelectedObjectsComponent for some other selection type.
    ''' </summary>
    Friend Overrides Function CreateSelectionInfo(ByVal requestedFilter As SelectionType, ByVal params As SelectionParameters) As ISelectionInfo

        Dim isComponentFilterValid = False
        If IsValid(requestedFilter, params.SwSelectionType) = False Then
            isComponentFilterValid = False
            If params.SelectedObjectsComponent Is Nothing = False Then
                isComponentFilterValid = True
            End If
        Else
            isComponentFilterValid = True
        End If
        If isComponentFilterValid = False Then
            Return Nothing
        End If

        Dim componentFileName As String = String.Empty
        Dim componentName As String = String.Empty
        Dim componentConfiguration As String = String.Empty
        Dim featureName As String
        Dim groupName As String = String.Empty
        Dim nativeId As String = String.Empty

        Dim resultType As SelectionType = SelectionType.Unknown

        Select Case params.SwSelectionType
            Case swSelectType_e.swSelCOMPONENTS
                ' In a drawing, a component selection arrives as a DrawingComponent. For the root
                ' entry, the file and configuration are read from its view; for any other entry
                ' they come from its Component.
                If params.ModelDoc.GetType() = swDocumentTypes_e.swDocDRAWING Then
                    If params.SelectedObject Is Nothing = False Then
                        Dim selectedDrawingComponent As DrawingComponent = TryCast(params.SelectedObject, DrawingComponent)
                        If selectedDrawingComponent Is Nothing = False Then
                            resultType = SelectionType.Component
                            componentName = selectedDrawingComponent.Name

                            If selectedDrawingComponent.IsRoot() Then
                                componentFileName = selectedDrawingComponent.View.GetReferencedModelName()
                                componentConfiguration = selectedDrawingComponent.View.ReferencedConfiguration
                            Else
                                componentFileName = selectedDrawingComponent.Component.GetPathName()
                                ' Writes the resolved component back into the shared params, so
                                ' filters tried later in the same pass see it too.
                                params.SelectedObjectsComponent = selectedDrawingComponent.Component
                                componentConfiguration = selectedDrawingComponent.Component.ReferencedConfiguration
                            End If
                        End If
                    End If
                Else
                    If params.SelectedObjectsComponent Is Nothing = False Then
                        resultType = SelectionType.Component
                        componentName = params.SelectedObjectsComponent.Name2
                        componentFileName = params.SelectedObjectsComponent.GetPathName()
                        componentConfiguration = params.SelectedObjectsComponent.ReferencedConfiguration
                    End If
                End If
            ' Covers faces, edges, drawing views and other non-component selections. The owning
            ' component is preferred; otherwise the drawing view's referenced model is used. With
            ' neither present, the type stays Unknown and the file name stays empty.
            Case Else
                If params.SelectedObjectsComponent Is Nothing Then
                    If params.SelectedObjectsDrawingView Is Nothing = False Then
                        resultType = SelectionType.Component
                        componentName = params.SelectedObjectsDrawingView.GetReferencedModelName()
                        If params.SelectedObjectsDrawingView.ReferencedDocument Is Nothing = False Then
                            componentFileName = params.SelectedObjectsDrawingView.ReferencedDocument.GetPathName()
                        End If
                        componentConfiguration = params.SelectedObjectsDrawingView.ReferencedConfiguration
                    End If
                Else
                    resultType = SelectionType.Component
                    componentName = params.SelectedObjectsComponent.Name2
                    componentFileName = params.SelectedObjectsComponent.GetPathName()
                    componentConfiguration = params.SelectedObjectsComponent.ReferencedConfiguration
                End If
        End Select

        'Component Type
        Select System.IO.Path.GetExtension(componentFileName).ToUpper()
            ' The extension is upper-cased before matching, so .sldprt and .SLDPRT both add the
            ' Part flag. An empty file name gives an empty extension and adds no flag.
            Case ".SLDPRT"
                resultType = resultType Or SelectionType.Part
            Case ".SLDASM"
                resultType = resultType Or SelectionType.Assembly
            Case ".SLDDRW"
                resultType = resultType Or SelectionType.Drawing
        End Select

        ' The feature name comes from the top-level document here, even when the selected
        ' component comes from another file.
        featureName = GetModelName(params.ModelDoc)

        Return New SelectionInfoBase(resultType, featureName, componentFileName, groupName, componentName, nativeId, componentConfiguration)
    End Function
End Class

''' <summary>
''' Handles sub-weld folder selections by reporting the selected feature's name together with the
''' name of the feature that owns it.
''' </summary>
Friend Class CutListItemSelectionFilter
    Inherits SelectionFilterDefinition

    Sub New()
        MyBase.New(SelectionType.CutListItem)
        ValidSourceTypes.Add(swSelectType_e.swSelSUBWELDFOLDER)
    End Sub

    Friend Overrides Function CreateSelectionInfo(ByVal requestedFilter As SelectionType, ByVal params As SelectionParameters) As ISelectionInfo
        If IsValid(requestedFilter, params.SwSelectionType) = False Then
            Return Nothing
        End If

        Dim componentFileName As String = String.Empty
        Dim featureName As String
        Dim componentConfiguration As String = String.Empty
        Dim parameterName As String = String.Empty
        Dim groupName As String = String.Empty
        Dim nativeId As String = String.Empty
        ' Without a NativeIdentifier, the native id stays an empty string.
        If params.NativeIdentifier Is Nothing = False Then
            nativeId = params.NativeIdentifier.ToString()
        End If

        Dim resultType As SelectionType = SelectionType.Unknown

        Select Case params.SwSelectionType
            Case swSelectType_e.swSelSUBWELDFOLDER
                resultType = SelectionType.CutListItem
                ' The selected object is taken as a Feature, and its owner feature supplies the
                ' group name. Example: an item named Item1 under a folder named Cut list gives
                ' parameterName Item1 and groupName Cut list.
                Dim cutListFeature As Feature = params.SelectedObject
                Dim cutListFolderFeature As Feature = cutListFeature.GetOwnerFeature()
                parameterName = cutListFeature.Name
                groupName = cutListFolderFeature.Name
        End Select

        ' When the item sits inside a component, that component's own model supplies the feature
        ' name instead of the top-level document.
        If params.SelectedObjectsComponent Is Nothing Then
            featureName = GetModelName(params.ModelDoc)
        Else
            featureName = GetModelName(params.SelectedObjectsComponent.GetModelDoc2())
        End If

        Return New SelectionInfoBase(resultType, featureName, componentFileName, groupName, parameterName, nativeId, componentConfiguration)
    End Function
End Class

Friend Class ParamaterSelectionFilter
    Inherits SelectionFilterDefinition

    Sub New()
        MyBase.New(SelectionType.Parameter)
        ValidSourceTypes.Add(swSelectType_e.swSelDIMENSIONS)
    End Sub

    Friend Overrides Function CreateSelectionInfo(ByVal requestedFilter As SelectionType, ByVal params As SelectionParameters) As ISelectionInfo
        If IsValid(requestedFilter, params.SwSelectionType) = False Then
            Return Nothing
        End If
        Dim componentFileName As String = String.Empty
        Dim featureName As String
        Dim componentConfiguration As String = String.Empty
        Dim parameterName As String = String.Empty
        Dim groupName As String = String.Empty
        Dim nativeId As String = String.Empty
        If params.NativeIdentifier Is Nothing = False Then
            nativeId = params.NativeIdentifier.ToString()
        End If

        Dim resultType As SelectionType = SelectionType.Unknown

        Select Case params.SwSelectionType
            Case swSelectType_e.swSelDIMENSIONS
                resultType = SelectionType.Parameter
                ' Only the text after the last '@' is removed. Example: in D1@Sketch1@Part1 the
                ' last '@' is at index 10, leaving D1@Sketch1. A name with no '@' (index -1), or
                ' whose only '@' comes first (index 0), is kept whole.
                Dim selectedDisplayDimension As DisplayDimension = CType(params.SelectedObject, DisplayDimension)
                Dim selectedDimension As Dimension = selectedDisplayDimension.GetDimension()
                parameterName = selectedDimension.FullName
                Dim atIndex As Integer = parameterName.LastIndexOf("@"c)
                If atIndex > 0 Then
                    parameterName = parameterName.Substring(0, atIndex)
                End If
        End Select
        featureName = GetModelName(params.ModelDoc)

        Return New SelectionInfoBase(resultType, featureName, componentFileName, groupName, parameterName, nativeId, componentConfiguration)
    End Function
End Class

''' <summary>
''' Reports only a fixed word for each entity kind and reads no geometry. Faces and edges reach this
''' filter before the component filter because of the provider's order.
''' </summary>
Friend Class GeometricEntitySelectionFilter
    Inherits SelectionFilterDefinition

    Sub New()
        MyBase.New(SelectionType.GeometricEntity)
        ValidSourceTypes.Add(swSelectType_e.swSelEDGES)
        ValidSourceTypes.Add(swSelectType_e.swSelFACES)
        ValidSourceTypes.Add(swSelectType_e.swSelVERTICES)
    End Sub

    Friend Overrides Function CreateSelectionInfo(ByVal requestedFilter As SelectionType, ByVal params As SelectionParameters) As ISelectionInfo
        If IsValid(requestedFilter, params.SwSelectionType) = False Then
            Return Nothing
        End If
        Dim componentFileName As String = String.Empty
        Dim featureName As String
        Dim componentConfiguration As String = String.Empty
        Dim entityName As String = String.Empty
        Dim groupName As String = String.Empty
        Dim nativeId As String = String.Empty

        Dim resultType As SelectionType = SelectionType.Unknown

        ' Each listed source type sets GeometricEntity. Since IsValid already admitted only these
        ' three types, the Unknown start value is always replaced.
        Select Case params.SwSelectionType
            Case swSelectType_e.swSelEDGES
                resultType = SelectionType.GeometricEntity
                entityName = "Edge"
            Case swSelectType_e.swSelFACES
                resultType = SelectionType.GeometricEntity
                entityName = "Face"
            Case swSelectType_e.swSelVERTICES
                resultType = SelectionType.GeometricEntity
                entityName = "Vertex"
        End Select
        featureName = GetModelName(params.ModelDoc)

        Return New SelectionInfoBase(resultType, featureName, componentFileName, groupName, entityName, nativeId, componentConfiguration)
    End Function
End Class
