' Represents a SolidWorks tree feature as a FeatureHolder and builds its children. UpdateFeatures
' adds custom-properties and material pseudo-children, one child per sub-feature of a known type,
' and an Attributes child if none was found. Every child carries this holder's info as its parent.
' The shared CreateFeatureInfo factory, also used by OnlineDocumentHolder, chooses the concrete
' holder class from the FeatureInfo type. BodyFeatureHolder is the fallback class and exposes no
' parameters.
Imports SolbeLia.Interfaces
Imports SolidWorks.Interop.sldworks
Imports SolbeLia.SolidWorks.Services
Imports SolbeLia.Library.Diagnostics

Namespace Online

  '''<summary>
  ''' Represents a feature in an OnlineDocumentHolder.
  '''</summary>
  Public Class OnlineFeatureHolder
    Inherits FeatureHolder

#Region "Fields"

    ''' <summary>
    ''' The wrapped tree feature; it is Nothing for document-level pseudo-features and is cleared by
    ''' Dispose.
    ''' </summary>
    Private _feature As Feature

    Private _customPropertiesFeatureHolder As FeatureHolder = Nothing

#End Region

#Region "Constructors, Destructors, and Related"

    Friend Sub New(ByVal info As IFeatureInfo, ByVal parentDocument As DocumentHolder, ByVal parentFeature As FeatureHolder, ByVal feature As Feature)
      MyBase.New(info, parentDocument, parentFeature)

      _feature = feature
    End Sub

#End Region

#Region "Properties"

    Friend ReadOnly Property Feature() As Feature
      Get
        Return _feature
      End Get
    End Property

#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' Requires Feature to be set, since the sub-feature walk starts from it. Each child
    ''' FeatureInfo gets this holder's info as its parent, which CreateFeatureInfo follows when
    ''' naming the child.
    ''' </summary>
    Protected Overrides Sub UpdateFeatures()
      MyBase.UpdateFeatures()

      Dim subFeature As Feature = Me.Feature.GetFirstSubFeature()

      Dim documentInfo As IDocumentInfo = Me.ParentDocument.Info
      Dim featureInfo As IFeatureInfo = Me.Info

      Dim featureName As String

      Dim newFeatureInfo As IFeatureInfo
      Dim newFeatureHolder As FeatureHolder

      newFeatureInfo = Nothing
      newFeatureHolder = Nothing

      ' -- This is a special object for custom properties --
      newFeatureInfo = New FeatureInfo("CustomProperties", Nothing, FeatureType.CustomProperties, featureInfo, documentInfo, False)
      ' As at document level, the custom-properties child survives across updates unless it was
      ' disposed; the material child is rebuilt every time.
      If _customPropertiesFeatureHolder Is Nothing OrElse _
         (_customPropertiesFeatureHolder.IsDisposed) Then
        _customPropertiesFeatureHolder = CreateFeatureInfo(newFeatureInfo, Me.ParentDocument, Me, Me.Feature)
      End If
      Me.ChildFeatures.Add(newFeatureInfo, _customPropertiesFeatureHolder)

      ' --- Material Data ---
      newFeatureInfo = New FeatureInfo("ObveVikMaterialData", Nothing, FeatureType.Material, featureInfo, documentInfo, False)
      newFeatureHolder = OnlineFeatureHolder.CreateFeatureInfo(newFeatureInfo, Me.ParentDocument, Me, Me.Feature)
      Me.ChildFeatures.Add(newFeatureInfo, newFeatureHolder)

      Dim AttributeFound As Boolean = False

      'Add the parts and assemblies
      While Not subFeature Is Nothing

        featureName = subFeature.Name

        Dim featureTypeName As String = subFeature.GetTypeName2()
        Dim featureType As FeatureType = FeatureTypeConverter.GetFeatureType(featureTypeName)

        ' Notes a real Attributes sub-feature so that no synthetic one is added after the walk.
        If (featureName = "Attributes") And (featureType = FeatureType.Attribute) Then
          AttributeFound = True
        End If

        If featureType <> FeatureType.Unknown Then
          Dim nativeIdentifier As NativeIdentifier = Nothing

          ' -- Persist Reference --
          Dim persistReferenceValue As Array
          ' The parent document must be an OnlineDocumentHolder, because the persistent reference
          ' comes from its live model.
          persistReferenceValue = DirectCast(ParentDocument, OnlineDocumentHolder).Document.Extension.GetPersistReference3(subFeature)
          If Not (persistReferenceValue Is Nothing) Then
            nativeIdentifier = New NativeIdentifier(persistReferenceValue)
          End If

          'New: Feature Info with parent feature.
          newFeatureInfo = New FeatureInfo(featureName, nativeIdentifier, featureType, featureInfo, documentInfo, False)
          newFeatureHolder = OnlineFeatureHolder.CreateFeatureInfo(newFeatureInfo, Me.ParentDocument, Me, subFeature)
          Me.ChildFeatures.Add(newFeatureInfo, newFeatureHolder)

        End If


        subFeature = subFeature.GetNextSubFeature()
      End While

      ' The synthetic Attributes child is anchored to this holder's own feature, not to a
      ' sub-feature.
      If Not AttributeFound Then
        newFeatureInfo = New FeatureInfo("Attributes", Nothing, FeatureType.Attribute, Me.Info, documentInfo, False)
        newFeatureHolder = CreateFeatureInfo(newFeatureInfo, Me.ParentDocument, Me, Me.Feature)
        Me.ChildFeatures.Add(newFeatureInfo, newFeatureHolder)
      End If

    End Sub

#End Region

#Region "Public Methods"

    Friend Shared Function CreateFeatureInfo(ByVal featureInfo As IFeatureInfo, ByVal parentDocument As DocumentHolder, ByVal parentFeature As FeatureHolder, ByVal feature As Feature) As FeatureHolder
      Dim newFeatureName As System.Text.StringBuilder

      newFeatureName = New System.Text.StringBuilder

      Dim trackedFeatureInfo As IFeatureInfo = featureInfo
      While True
        newFeatureName.Append(trackedFeatureInfo.Name)
        newFeatureName.Append("@")

        If trackedFeatureInfo.ParentFeature Is Nothing Then
          'Finished
          newFeatureName.Append(trackedFeatureInfo.ParentDocument.FileName)
          Exit While
        Else
          trackedFeatureInfo = trackedFeatureInfo.ParentFeature
        End If

      End While

      'Create the feature here
      Dim newFeatureHolder As FeatureHolder = Nothing
      StructuredTraceSource.Instance.TraceInformation(String.Format("Creating FeatureInfo for {0} ""{1}""", featureInfo.Type, newFeatureName))

      Select Case featureInfo.Type
        Case FeatureType.CustomProperties
          newFeatureHolder = New PropertiesFeatureHolder(featureInfo, parentDocument, parentFeature, feature)
        Case FeatureType.Material
          newFeatureHolder = New MaterialFeatureHolder(featureInfo, parentDocument, parentFeature, feature)
        Case FeatureType.Attribute
          newFeatureHolder = New AttributeFeatureHolder(featureInfo, parentDocument, parentFeature, feature)
        Case FeatureType.SummaryInfo
          newFeatureHolder = New SummaryInfoFeatureHolder(featureInfo, parentDocument, parentFeature, feature)
        Case FeatureType.View
          newFeatureHolder = New ViewFeatureHolder(featureInfo, parentDocument, parentFeature, feature)
        Case FeatureType.CutListItem
          newFeatureHolder = New CutListItemFeatureHolder(featureInfo, parentDocument, parentFeature, feature)
        Case FeatureType.Component
          newFeatureHolder = New ComponentFeatureHolder(featureInfo, parentDocument, parentFeature, feature)
        Case Else
          newFeatureHolder = New BodyFeatureHolder(featureInfo, parentDocument, parentFeature, feature)
      End Select

      Return newFeatureHolder
    End Function

#End Region

#Region "Disposing"

    ''' <summary>
    ''' Clears the feature and custom-properties references after the base dispose has run.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      MyBase.Dispose(disposing)

      _customPropertiesFeatureHolder = Nothing
      _feature = Nothing
    End Sub

#End Region

  End Class

  ''' <summary>
  ''' Fallback holder for features without a specific class. It reports an empty parameter
  ''' collection, reads ParameterValue.Empty for every parameter and rejects every write by
  ''' returning False.
  ''' </summary>
  Public Class BodyFeatureHolder
    Inherits OnlineFeatureHolder

#Region "Constructors, Destructors, and Related"

    Friend Sub New(ByVal key As IFeatureInfo, ByVal parentDocument As DocumentHolder, ByVal parentFeature As FeatureHolder, ByVal feature As Feature)
      MyBase.New(key, parentDocument, parentFeature, feature)
    End Sub

#End Region

#Region "Overrides"

    Public Overrides Function GetParameters() As ParameterInfoCollection
      Dim collection As New ParameterInfoCollection()

      Return collection

    End Function

    Public Overrides Function GetParameterValue(ByVal parameter As IParameterInfo, ByVal configuration As IConfigurationInfo) As ParameterValue
      Return ParameterValue.Empty

    End Function

    Public Overrides Function SetParameterValue(ByVal parameter As IParameterInfo, ByVal configuration As IConfigurationInfo, ByVal newValue As ParameterValue) As Boolean

      Return False

    End Function

#End Region

  End Class

  ''' <summary>
  ''' Created for FeatureType.CutListItem; it adds nothing to the behaviour of OnlineFeatureHolder.
  ''' </summary>
  Public Class CutListItemFeatureHolder
    Inherits OnlineFeatureHolder

#Region "Constructors, Destructors, and Related"

    Friend Sub New(ByVal key As IFeatureInfo, ByVal parentDocument As DocumentHolder, ByVal parentFeature As FeatureHolder, ByVal feature As Feature)
      MyBase.New(key, parentDocument, parentFeature, feature)
    End Sub

#End Region

  End Class

End Namespace
