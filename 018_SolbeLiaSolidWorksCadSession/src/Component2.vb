' Wraps SolidWorks assembly components and cut-list folder features as document references, and
' exposes drawing-view references as parameters. ComponentDocumentReference copies most component
' data into fields once, in its constructor, and classifies the referenced file by its type.
' Callers then fill in part number, BOM quantity, display state and mass properties through Friend
' setters. UpdateKey must follow SetPartNumber for the key to use the part number.
' CutListItemReference builds its key and classification from a body folder feature and reads the
' cut-list exclusion live from that feature, while the two parameter classes read a drawing view's
' referenced configuration or document path and stay empty for sheets.
Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.sldworks

Imports InterfacesCad = SolbeLia.Interfaces.Cad
Imports SolidWorksAlias = SolidWorks.Interop.sldworks
Imports Parameter = SolbeLia.Cad.Parameter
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
        ''' <summary>
        ''' Starts as configuration@file name and is rebuilt only by UpdateKey.
        ''' </summary>
        Private _modelKey As String
        ''' <summary>
        ''' Set from the file type in the constructor; UpdateClassificationBitmask can later add
        ''' weldment or sheet-metal bits and drop RegularPart, but never removes them.
        ''' </summary>
        Private _classificationBitmask As InterfacesCad.ClassificationBitmask
        ''' <summary>
        ''' Nullable, so ComponentDisplayState returns Nothing until SetComponentDisplayState has
        ''' been called.
        ''' </summary>
        Private _componentDisplayState As InterfacesCad.ComponentDisplayState?
        ''' <summary>
        ''' Nothing until SetMassProperties is called.
        ''' </summary>
        Private _massProperties As InterfacesCad.IMassProperties

        Friend Sub New(nativeComponent As Component2, Optional referencedConfiguration As String = Nothing)
            _nativeComponent = nativeComponent
            _name = nativeComponent.Name2
            ' Name2 of a component inside a subassembly carries its parent path separated by
            ' slashes, e.g. "Sub-1/Bolt-2": LastIndexOf gives 5 and Substring(6) keeps "Bolt-2".
            ' With no slash the result is -1 and the whole name stays; the slash position is left
            ' in Index.
            Index = _name.LastIndexOf("/"c)
            If Index > 0 Then _name = _name.Substring(Index + 1)
            _excludeFromBom = nativeComponent.ExcludeFromBOM
            ' Only the suppressed state counts, so lightweight or resolved components give False.
            _isSuppressed = (nativeComponent.GetSuppression = swComponentSuppressionState_e.swComponentSuppressed)
            ' An explicit configuration overrides the one the component references, so
            ' ReferencedConfigurationName and the key follow the caller's choice.
            If referencedConfiguration Is Nothing Then
                _referencedConfiguration = nativeComponent.ReferencedConfiguration
            Else
                _referencedConfiguration = referencedConfiguration
            End If
            _path = nativeComponent.GetPathName()
            _isVirtual = nativeComponent.IsVirtual
            _isEnvelope = nativeComponent.IsEnvelope()
            _componentReference = nativeComponent.ComponentReference
            ' Must run after _path is set, because the document type is taken from the path.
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
        ''' Stores the three values as given without checking them against each other, so only
        ''' HasBomQuantity tells whether BomQuantity applies.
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
        Public Overrides ReadOnly Property ClassificationBitmask As InterfacesCad.ClassificationBitmask
            Get
                Return _classificationBitmask
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentDisplayState As InterfacesCad.ComponentDisplayState?
            Get
                Return _componentDisplayState
            End Get
        End Property
        Public Overrides ReadOnly Property MassProperties As InterfacesCad.IMassProperties
            Get
                Return _massProperties
            End Get
        End Property
        Friend Sub SetComponentDisplayState(value As InterfacesCad.ComponentDisplayState)
            _componentDisplayState = value
        End Sub
        Friend Sub SetMassProperties(massProps As InterfacesCad.IMassProperties)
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
        ''' Weldment takes precedence: with both flags True only WeldmentPart is added, and sheet
        ''' metal is considered only when isWeldment is False. RegularPart is dropped whenever a
        ''' specialised bit is added, and with both flags False the mask is unchanged.
        ''' </summary>
        Public Sub UpdateClassificationBitmask(isWeldment As Boolean, isSheetMetal As Boolean)
            Dim bitmask = _classificationBitmask
            If isWeldment Then
                bitmask = bitmask Or InterfacesCad.ClassificationBitmask.WeldmentPart
                bitmask = bitmask And Not InterfacesCad.ClassificationBitmask.RegularPart
            Else
                If isSheetMetal Then
                    bitmask = bitmask Or InterfacesCad.ClassificationBitmask.SheetMetalPart
                    bitmask = bitmask And Not InterfacesCad.ClassificationBitmask.RegularPart
                End If
            End If
            _classificationBitmask = bitmask
        End Sub
        ''' <summary>
        ''' Every result carries Item. Part files also get Part, Model and RegularPart, assemblies
        ''' get Assembly and Model, drawings get Drawing only, and any other type keeps just Item.
        ''' </summary>
        Private Shared Function GetClassificationBitmask(fileName As String, leComp As Component2) As InterfacesCad.ClassificationBitmask
            ' Nothing for an enum is zero, so the mask starts with no bits set.
            Dim result As InterfacesCad.ClassificationBitmask = Nothing
            result = result Or InterfacesCad.ClassificationBitmask.Item

            Select Case DocumentContext.GetDocumentTypeFromFileName(fileName)
                Case InterfacesCad.DocumentType.Part
                    ' add part attributes
                    result = result Or InterfacesCad.ClassificationBitmask.Part Or InterfacesCad.ClassificationBitmask.Model Or InterfacesCad.ClassificationBitmask.RegularPart

                    ' If the component returns no model document, both checks below are skipped
                    ' and the part stays a RegularPart.
                    Dim model = TryCast(leComp.GetModelDoc2(), ModelDoc2)
                    If model IsNot Nothing Then

                        ' Add weldment attributes
                        If DirectCast(model, IPartDoc).IsWeldment() Then
                            result = result Or InterfacesCad.ClassificationBitmask.WeldmentPart
                            result = result And Not InterfacesCad.ClassificationBitmask.RegularPart
                        End If

                        ' Add sheet metal attributes
                        If model.GetBendState <> swSMBendState_e.swSMBendNotApplicable Then
                            result = result Or InterfacesCad.ClassificationBitmask.SheetMetalPart
                            result = result And Not InterfacesCad.ClassificationBitmask.RegularPart
                        End If

                    End If

                Case InterfacesCad.DocumentType.Assembly
                    'add assembly attributes
                    result = result Or InterfacesCad.ClassificationBitmask.Assembly Or InterfacesCad.ClassificationBitmask.Model
                Case InterfacesCad.DocumentType.Drawing
                    result = result Or InterfacesCad.ClassificationBitmask.Drawing
            End Select

            Return result

        End Function
        ''' <summary>
        ''' Clears references
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            ' After disposal Component returns Nothing, while the other properties still return
            ' the values copied in the constructor.
            MyBase.Dispose(disposing)
            _nativeComponent = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' Reference for one cut-list folder feature of a part, identified by feature name,
    ''' configuration and model path; the caller's index keeps Name distinct but is not part of Key.
    ''' </summary>
    Public Class CutListItemReference : Inherits DocumentReference
        Private _feature As SolidWorksAlias.Feature
        Private _isSuppressed As Boolean
        Private _name As String
        Private _configurationName As String
        Private _path As String
        Private _bomQuantityPropertyName As String
        Private _bomQuantity As Double
        Private _hasBomQuantity As Boolean
        Private _key As String
        Private _classificationBitmask As InterfacesCad.ClassificationBitmask

        Friend Sub New(feature As SolidWorksAlias.Feature, modelPath As String, referencedConfigurationName As String, index As Integer)
            _feature = feature
            _path = modelPath
            _name = _feature.Name
            _configurationName = referencedConfigurationName
            _key = _name & "@" & _configurationName & "@" & IO.Path.GetFileName(modelPath)

            'append index to name in case there are items with duplicate names.
            _name = _name & "-" & index
            ' Suppression is asked for this one configuration only, so the first element of the
            ' returned array is taken, and FirstOrDefault yields False if that array is empty.
            Dim q = CType(_feature.IsSuppressed2(swInConfigurationOpts_e.swSpecifyConfiguration, New String() {_configurationName}), Array).Cast(Of Boolean)()
            _isSuppressed = q.FirstOrDefault()
            _classificationBitmask = GetClassificationBitmask(_feature)
        End Sub

        Friend ReadOnly Property Feature As SolidWorksAlias.Feature
            Get
                Return _feature
            End Get
        End Property
        ''' <summary>
        ''' Read from the live feature on every call rather than cached, so it relies on the feature
        ''' that Dispose sets to Nothing.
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

        ''' <summary>
        ''' The values that a component would supply are fixed here: not virtual, not envelope,
        ''' empty reference and part number, Hide display state and no mass properties.
        ''' </summary>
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

        Public Overrides ReadOnly Property ClassificationBitmask As InterfacesCad.ClassificationBitmask
            Get
                Return _classificationBitmask
            End Get
        End Property
        Public Overrides ReadOnly Property ComponentDisplayState As InterfacesCad.ComponentDisplayState?
            Get
                Return InterfacesCad.ComponentDisplayState.Hide
            End Get
        End Property

        Public Overrides ReadOnly Property MassProperties As InterfacesCad.IMassProperties
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Only features whose specific feature is a BodyFolder can be cut lists; any other
        ''' feature, and any cut-list type not listed, maps to NoCutList.
        ''' </summary>
        Private Shared Function GetCutListItemType(feature As SolidWorksAlias.Feature) As InterfacesCad.CutListItemType
            Dim specificFeature As BodyFolder = TryCast(feature.GetSpecificFeature2(), BodyFolder)

            If specificFeature Is Nothing Then Return InterfacesCad.CutListItemType.NoCutList

            Select Case specificFeature.GetCutListType()
                Case swCutListType_e.swWeldmentCutlist
                    Return InterfacesCad.CutListItemType.Weldment
                Case swCutListType_e.swSheetmetalCutlist
                    Return InterfacesCad.CutListItemType.SheetMetal
                Case swCutListType_e.swSolidbodyCutList
                    Return InterfacesCad.CutListItemType.CutList
                Case Else
                    Return InterfacesCad.CutListItemType.NoCutList
            End Select
        End Function

        ''' <summary>
        ''' Each recognised cut-list type adds CutListItem plus its own kind bit, while NoCutList
        ''' leaves just Item.
        ''' </summary>
        Private Shared Function GetClassificationBitmask(feature As SolidWorksAlias.Feature) As InterfacesCad.ClassificationBitmask
            Dim result As InterfacesCad.ClassificationBitmask = Nothing

            result = result Or InterfacesCad.ClassificationBitmask.Item

            Select Case GetCutListItemType(feature)
                Case InterfacesCad.CutListItemType.Weldment
                    result = result Or InterfacesCad.ClassificationBitmask.CutListItem
                    ' add weldment attributes
                    result = result Or InterfacesCad.ClassificationBitmask.WeldmentCutListItem

                Case InterfacesCad.CutListItemType.SheetMetal
                    ' add sheet metal attributes
                    result = result Or InterfacesCad.ClassificationBitmask.CutListItem
                    result = result Or InterfacesCad.ClassificationBitmask.SheetMetalCutListItem

                Case InterfacesCad.CutListItemType.CutList
                    ' add part attributes
                    result = result Or InterfacesCad.ClassificationBitmask.CutListItem
                    result = result Or InterfacesCad.ClassificationBitmask.BodyCutListItem
            End Select

            Return result

        End Function
        ''' <summary>
        ''' Returns the indexed name, e.g. "Cut-List-Item1-3", not the key.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>
    ''' Parameter holding the configuration a drawing view shows; other feature types leave the
    ''' value empty.
    ''' </summary>
    Public Class ReferencedConfigurationName : Inherits Parameter

        Friend Sub New(info As InterfacesCad.IParameterInfo, configuration As InterfacesCad.IConfiguration)
            MyBase.New(info, configuration)
        End Sub
        Protected Overrides Function ReadValue() As InterfacesCad.ParameterValue
            Dim result = InterfacesCad.ParameterValue.Empty
            Select Case Info.Feature.Type
                Case InterfacesCad.FeatureType.View
                    Dim nativeView = CType(Info.Feature, View).NativeView

                    ' Only EvaluatedValue is set; the rest of the result keeps the values of
                    ' ParameterValue.Empty.
                    result.EvaluatedValue = nativeView.ReferencedConfiguration
                ' Sheets, and any feature type not listed, return ParameterValue.Empty unchanged.
                Case InterfacesCad.FeatureType.Sheet
                    'do nothing
            End Select
            Return result
        End Function
    End Class


    ''' <summary>
    ''' Parameter holding the full path of the document a drawing view references.
    ''' </summary>
    Public Class ReferencedDocumentName : Inherits Parameter

        Friend Sub New(info As InterfacesCad.IParameterInfo, configuration As InterfacesCad.IConfiguration)
            MyBase.New(info, configuration)
        End Sub
        Protected Overrides Function ReadValue() As InterfacesCad.ParameterValue
            Dim result = InterfacesCad.ParameterValue.Empty
            Select Case Info.Feature.Type
                Case InterfacesCad.FeatureType.View
                    Dim detailView = CType(Info.Feature, View)
                    Dim referencedDoc = detailView.NativeView.ReferencedDocument
                    ' A view without a referenced document leaves the value empty instead of
                    ' failing.
                    If referencedDoc IsNot Nothing Then result.EvaluatedValue = referencedDoc.GetPathName()
                Case InterfacesCad.FeatureType.Sheet
                    'do nothing
            End Select
            Return result
        End Function
    End Class
End Namespace
