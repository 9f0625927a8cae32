Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.sldworks

Imports Interfaces = SolbeLia.Interfaces.Cad
Imports SolbeLia.Cad
Imports SolbeLia.SolidWorks.Common

Namespace SolbeLia.SolidWorks.CadSession
    ''' <summary>
    ''' Represents a model document or assembly reference in the context of an assembly.
    ''' </summary>
    Public Class ComponentDocumentReference : Inherits DocumentReference
        Private _nativeComponent As Component2
        Private _excludeFromBom As Boolean
        Private _isSuppressed As Boolean
        Private _name As String
        Private _referencedConfiguration As String
        Private _path As String
        Private _isVirtual As Boolean
        Private _isEnvelope As Boolean
        Private _componentReference As String
        Private _partNumber As String
        Private _bomQuantityPropertyName As String
        Private _bomQuantity As Double
        Private _hasBomQuantity As Boolean
        Private _modelKey As String
        Private _classificationBitmask As Interfaces.ClassificationBitmask
        Private _componentDisplayState As Interfaces.ComponentDisplayState?
        Private _massProperties As Interfaces.IMassProperties

        ''' <summary>
        ''' All values are read from the native component once, here. The properties return this
        ''' snapshot and do not follow later changes to the component.
        ''' </summary>
        Friend Sub New(nativeComponent As Component2, Optional referencedConfiguration As String = Nothing)
            _nativeComponent = nativeComponent
            _name = nativeComponent.Name2
            ' Name2 holds the path through sub-assemblies, so only the part after the last slash
            ' is kept. For example, "Frame-1/Bolt-2" becomes "Bolt-2". A name without a slash is
            ' kept whole.
            Index = _name.LastIndexOf("/"c)
            If Index > 0 Then _name = _name.Substring(Index + 1)
            _excludeFromBom = nativeComponent.ExcludeFromBOM
            ' Only the fully suppressed state counts. Lightweight and resolved components are
            ' reported as not suppressed.
            _isSuppressed = (nativeComponent.GetSuppression = swComponentSuppressionState_e.swComponentSuppressed)
            ' A configuration passed in overrides the one the component references in the
            ' assembly.
            If referencedConfiguration Is Nothing Then
                _referencedConfiguration = nativeComponent.ReferencedConfiguration
            Else
                _referencedConfiguration = referencedConfiguration
            End If
            _path = nativeComponent.GetPathName()
            _isVirtual = nativeComponent.IsVirtual
            _isEnvelope = nativeComponent.IsEnvelope()
            _componentReference = nativeComponent.ComponentReference
            _classificationBitmask = GetClassificationBitmask(_path, _nativeComponent)
            _modelKey = String.Format("{0}@{1}", _referencedConfiguration, IO.Path.GetFileName(_path))
        End Sub

        Friend ReadOnly Property Component As Component2
            Get
                Return _nativeComponent
            End Get
        End Property

        Public Overrides ReadOnly Property ExcludeFromBom As Boolean
            Get
                Return _excludeFromBom
            End Get
        End Property
        Public Overrides ReadOnly Property IsSuppressed As Boolean
            Get
                Return _isSuppressed
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        Public Overrides ReadOnly Property ReferencedConfigurationName As String
            Get
                Return _referencedConfiguration
            End Get
        End Property

        Public Overrides ReadOnly Property ReferencedDocumentPath As String
            Get
                Return _path
            End Get
        End Property

        Public Overrides ReadOnly Property IsVirtual As Boolean
            Get
                Return _isVirtual
            End Get
        End Property

        Public Overrides ReadOnly Property IsEnvelope As Boolean
            Get
                Return _isEnvelope
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentReference As String
            Get
                Return _componentReference
            End Get
        End Property

        Public Overrides ReadOnly Property PartNumber As String
            Get
                Return _partNumber
            End Get
        End Property
        ''' <summary>
        ''' The value is stored even when hasValue is False, so readers check HasBomQuantity before
        ''' using BomQuantity.
        ''' </summary>
        Friend Sub SetBomQuantity(hasValue As Boolean, value As Double, propertyName As String)
            _bomQuantity = value
            _hasBomQuantity = hasValue
            _bomQuantityPropertyName = propertyName
        End Sub
        Public Overrides ReadOnly Property BomQuantityPropertyName As String
            Get
                Return _bomQuantityPropertyName
            End Get
        End Property
        Public Overrides ReadOnly Property BomQuantity As Double
            Get
                Return _bomQuantity
            End Get
        End Property
        Public Overrides ReadOnly Property HasBomQuantity As Boolean
            Get
                Return _hasBomQuantity
            End Get
        End Property
        Public Overrides ReadOnly Property Key As String
            Get
                Return _modelKey
            End Get
        End Property
        Public Overrides ReadOnly Property ClassificationBitmask As Interfaces.ClassificationBitmask
            Get
                Return _classificationBitmask
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentDisplayState As Interfaces.ComponentDisplayState?
            Get
                Return _componentDisplayState
            End Get
        End Property
        Public Overrides ReadOnly Property MassProperties As Interfaces.IMassProperties
            Get
                Return _massProperties
            End Get
        End Property
        Friend Sub SetComponentDisplayState(value As Interfaces.ComponentDisplayState)
            _componentDisplayState = value
        End Sub
        Friend Sub SetMassProperties(massProps As Interfaces.IMassProperties)
            _massProperties = massProps
        End Sub
        Friend Sub SetPartNumber(value As String)
            _partNumber = value
        End Sub
        Friend Sub UpdateKey()
            If String.IsNullOrEmpty(_partNumber) Then
                _modelKey = String.Format("{0}@{1}", _referencedConfiguration, IO.Path.GetFileName(_path))
            Else
                _modelKey = String.Format("{0}@{1}", _partNumber, IO.Path.GetFileName(_path))
            End If
        End Sub
        ''' <summary>
        ''' This only adds flags and never clears Weldment or SheetMetal already set. When
        ''' isWeldment is True, isSheetMetal is ignored. Either flag clears NonWeldment, so
        ''' NonWeldment and Weldment/SheetMetal are never both set here.
        ''' </summary>
        Public Sub UpdateClassificationBitmask(isWeldment As Boolean, isSheetMetal As Boolean)
            Dim bitmask = _classificationBitmask
            If isWeldment Then
                bitmask = bitmask Or Interfaces.ClassificationBitmask.Weldment
                bitmask = bitmask And Not Interfaces.ClassificationBitmask.NonWeldment
            Else
                If isSheetMetal Then
                    bitmask = bitmask Or Interfaces.ClassificationBitmask.SheetMetal
                    bitmask = bitmask And Not Interfaces.ClassificationBitmask.NonWeldment
                End If
            End If
            _classificationBitmask = bitmask
        End Sub
        ''' <summary>
        ''' Compound is always set. A file type that is not part, assembly or drawing yields only
        ''' Compound. The type comes from the file name, not from the loaded model.
        ''' </summary>
        Private Shared Function GetClassificationBitmask(fileName As String, leComp As Component2) As Interfaces.ClassificationBitmask
            Dim result As Interfaces.ClassificationBitmask = Nothing
            result = result Or Interfaces.ClassificationBitmask.Compound

            Select Case DocumentContext.GetDocumentTypeFromFileName(fileName)
                Case Interfaces.DocumentType.SldPrt
                    ' add part attributes
                    result = result Or Interfaces.ClassificationBitmask.Part Or Interfaces.ClassificationBitmask.CutList Or Interfaces.ClassificationBitmask.NonWeldment

                    ' If the model is not loaded, this is Nothing. The part then keeps NonWeldment
                    ' even if it is a weldment or sheet metal. UpdateClassificationBitmask can add
                    ' those flags later.
                    Dim model = TryCast(leComp.GetModelDoc2(), ModelDoc2)
                    If model IsNot Nothing Then

                        ' Add weldment attributes
                        If DirectCast(model, IPartDoc).IsWeldment() Then
                            result = result Or Interfaces.ClassificationBitmask.Weldment
                            result = result And Not Interfaces.ClassificationBitmask.NonWeldment
                        End If

                        ' Add sheet metal attributes
                        If model.GetBendState <> swSMBendState_e.swSMBendNotApplicable Then
                            result = result Or Interfaces.ClassificationBitmask.SheetMetal
                            result = result And Not Interfaces.ClassificationBitmask.NonWeldment
                        End If

                    End If

                Case Interfaces.DocumentType.SldAsm
                    'add assembly attributes
                    result = result Or Interfaces.ClassificationBitmask.Assembly Or Interfaces.ClassificationBitmask.CutList
                Case Interfaces.DocumentType.Drawing
                    result = result Or Interfaces.ClassificationBitmask.DrawingSheet
            End Select

            Return result

        End Function
        ''' <summary>
        ''' Clears references
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            ' Only the native component is released. The cached values stay readable, but
            ' Component returns Nothing afterwards.
            MyBase.Dispose(disposing)
            _nativeComponent = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' A cut-list folder inside a part, treated as a BOM row. It has no component, so virtual,
    ''' envelope, reference and part number have fixed values.
    ''' </summary>
    Public Class CutListItemReference : Inherits DocumentReference
        Private _feature As Feature
        Private _isSuppressed As Boolean
        Private _name As String
        Private _configurationName As String
        Private _path As String
        Private _bomQuantityPropertyName As String
        Private _bomQuantity As Double
        Private _hasBomQuantity As Boolean
        Private _key As String
        Private _classificationBitmask As Interfaces.ClassificationBitmask

        Friend Sub New(feature As Feature, modelPath As String, referencedConfigurationName As String, index As Integer)
            _feature = feature
            _path = modelPath
            _name = _feature.Name
            _configurationName = referencedConfigurationName
            _key = _name & "@" & _configurationName & "@" & IO.Path.GetFileName(modelPath)

            'append index to name in case there are items with duplicate names.
            _name = _name & "-" & index
            ' Suppression is asked only for this item's configuration, and the first answer is
            ' used. An empty result gives False.
            Dim q = CType(_feature.IsSuppressed2(1, New String() {_configurationName}), Array).Cast(Of Boolean)()
            _isSuppressed = q.FirstOrDefault()
            _classificationBitmask = GetClassificationBitmask(_feature)
        End Sub

        Friend ReadOnly Property Feature As Feature
            Get
                Return _feature
            End Get
        End Property
        ''' <summary>
        ''' Unlike the other values, this is read from the feature on each call, so it follows later
        ''' changes to the cut list.
        ''' </summary>
        Public Overrides ReadOnly Property ExcludeFromBom As Boolean
            Get
                ' Excludes from bom
                Return _feature.ExcludeFromCutList
            End Get
        End Property

        Public Overrides ReadOnly Property IsSuppressed As Boolean
            Get
                Return _isSuppressed
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        Public Overrides ReadOnly Property ReferencedConfigurationName As String
            Get
                Return _configurationName
            End Get
        End Property

        Public Overrides ReadOnly Property ReferencedDocumentPath As String
            Get
                Return _path
            End Get
        End Property

        Public Overrides ReadOnly Property IsVirtual As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property IsEnvelope As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentReference As String
            Get
                Return String.Empty
            End Get
        End Property

        Public Overrides ReadOnly Property PartNumber As String
            Get
                Return String.Empty
            End Get
        End Property
        Friend Sub SetBomQuantity(hasValue As Boolean, value As Double, propertyName As String)
            _bomQuantity = value
            _hasBomQuantity = hasValue
            _bomQuantityPropertyName = propertyName
        End Sub
        Public Overrides ReadOnly Property BomQuantityPropertyName As String
            Get
                Return _bomQuantityPropertyName
            End Get
        End Property
        Public Overrides ReadOnly Property BomQuantity As Double
            Get
                Return _bomQuantity
            End Get
        End Property
        Public Overrides ReadOnly Property HasBomQuantity As Boolean
            Get
                Return _hasBomQuantity
            End Get
        End Property

        Public Overrides ReadOnly Property Key As String
            Get
                Return _key
            End Get
        End Property
        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
            _feature = Nothing

        End Sub

        Public Overrides ReadOnly Property ClassificationBitmask As Interfaces.ClassificationBitmask
            Get
                Return _classificationBitmask
            End Get
        End Property
        ''' <summary>
        ''' Cut-list items always report Hidden, whatever the configuration setting.
        ''' </summary>
        Public Overrides ReadOnly Property ComponentDisplayState As Interfaces.ComponentDisplayState?
            Get
                Return Interfaces.ComponentDisplayState.Hidden
            End Get
        End Property

        Public Overrides ReadOnly Property MassProperties As Interfaces.IMassProperties
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' This returns NotSet when the feature is not a body folder or its cut-list type is not
        ''' one of the three handled.
        ''' </summary>
        Private Shared Function GetCutListItemType(feature As Feature) As Interfaces.CutListItemType
            Dim specificFeature As BodyFolder = TryCast(feature.GetSpecificFeature2(), BodyFolder)

            If specificFeature Is Nothing Then Return Interfaces.CutListItemType.NotSet

            Select Case specificFeature.GetCutListType()
                Case swCutListType_e.swWeldmentCutlist
                    Return Interfaces.CutListItemType.Weldment
                Case swCutListType_e.swSheetmetalCutlist
                    Return Interfaces.CutListItemType.SheetMetal
                Case swCutListType_e.swSolidbodyCutList
                    Return Interfaces.CutListItemType.Solidbody
                Case Else
                    Return Interfaces.CutListItemType.NotSet
            End Select
        End Function

        ''' <summary>
        ''' NonComponentCutListItem is always set. CutListFolder is added only when the cut-list
        ''' type is recognised, so NotSet items carry NonComponentCutListItem alone.
        ''' </summary>
        Private Shared Function GetClassificationBitmask(feature As Feature) As Interfaces.ClassificationBitmask
            Dim result As Interfaces.ClassificationBitmask = Nothing

            result = result Or Interfaces.ClassificationBitmask.NonComponentCutListItem

            Select Case GetCutListItemType(feature)
                Case Interfaces.CutListItemType.Weldment
                    result = result Or Interfaces.ClassificationBitmask.CutListFolder
                    ' add weldment attributes
                    result = result Or Interfaces.ClassificationBitmask.WeldmentCutList

                Case Interfaces.CutListItemType.SheetMetal
                    ' add sheet metal attributes
                    result = result Or Interfaces.ClassificationBitmask.CutListFolder
                    result = result Or Interfaces.ClassificationBitmask.SheetMetalCutList

                Case Interfaces.CutListItemType.Solidbody
                    ' add part attributes
                    result = result Or Interfaces.ClassificationBitmask.CutListFolder
                    result = result Or Interfaces.ClassificationBitmask.SolidBodyCutList
            End Select

            Return result

        End Function
        ''' <summary>
        ''' This returns the indexed name, so duplicate folder names stay apart.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>
    ''' The referenced configuration is read only from detail views. For drawings and all other
    ''' feature types the value stays empty.
    ''' </summary>
    Public Class ReferencedConfigurationName : Inherits Parameter

        Friend Sub New(info As Interfaces.IParameterInfo, configuration As Interfaces.IConfiguration)
            MyBase.New(info, configuration)
        End Sub
        Protected Overrides Function ReadValue() As Interfaces.ParameterValue
            Dim result = Interfaces.ParameterValue.Empty
            Select Case Info.Feature.Type
                Case Interfaces.FeatureType.DetailView
                    ' The DetailView type is taken to mean the feature is a View, so the cast
                    ' relies on that pairing.
                    Dim nativeView = CType(Info.Feature, View).NativeView

                    result.EvaluatedValue = nativeView.ReferencedConfiguration
                Case Interfaces.FeatureType.Drawing
                    'do nothing
            End Select
            Return result
        End Function
    End Class


    Public Class ReferencedDocumentName : Inherits Parameter

        Friend Sub New(info As Interfaces.IParameterInfo, configuration As Interfaces.IConfiguration)
            MyBase.New(info, configuration)
        End Sub
        Protected Overrides Function ReadValue() As Interfaces.ParameterValue
            Dim result = Interfaces.ParameterValue.Empty
            Select Case Info.Feature.Type
                Case Interfaces.FeatureType.DetailView
                    Dim detailView = CType(Info.Feature, View)
                    Dim referencedDoc = detailView.NativeView.ReferencedDocument
                    ' A view with no referenced document leaves the value empty.
                    If referencedDoc IsNot Nothing Then result.EvaluatedValue = referencedDoc.GetPathName()
                Case Interfaces.FeatureType.Drawing
                    'do nothing
            End Select
            Return result
        End Function
    End Class
End Namespace
