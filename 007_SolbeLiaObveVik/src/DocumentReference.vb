Imports System.Threading
Imports SolbeLia.Interfaces.Cad
Imports ActivitiesApi = SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A document of a mode, narrowed to a configuration and to one feature (a cut-list item) when
    ''' their names are given. The document is read on the first Read; the cache of its values is
    ''' made then.
    ''' </summary>
    Public Class DocumentReference
        Implements ActivitiesApi.IDocument, IDisposable

        Private Const UnitOfMeasurePropertyName As String = "UNIT_OF_MEASURE"

        Private ReadOnly _getMode As Func(Of DocumentManagerMode)
        Private ReadOnly _references As DocumentReferenceDictionary
        Private ReadOnly _fullPath As String
        Private ReadOnly _configurationName As String
        Private ReadOnly _referencedFeatureName As String
        Private _document As IDocument
        Private _feature As IFeature
        Private _configuration As IConfiguration
        Private _cache As Cache
        Private _components As List(Of Component)
        Private _bomRow As BomRow
        Private _key As String
        Private _isDisposed As Boolean

        ''' <summary>
        ''' A reference to a document that is read already.
        ''' </summary>
        Public Sub New(getMode As Func(Of DocumentManagerMode), document As IDocument, configurationName As String)
            _getMode = getMode
            _document = document
            _fullPath = If(document Is Nothing, Nothing, document.FullPath)
            _configurationName = configurationName
        End Sub

        Friend Sub New(references As DocumentReferenceDictionary, fullPath As String, configurationName As String, featureName As String)
            _references = references
            _fullPath = fullPath
            _configurationName = configurationName
            _referencedFeatureName = featureName
        End Sub

        Public ReadOnly Property Mode As DocumentManagerMode
            Get
                If _references IsNot Nothing Then Return _references.Mode
                Return If(_getMode Is Nothing, Nothing, _getMode())
            End Get
        End Property

        Public ReadOnly Property DocumentReferences As DocumentReferenceDictionary
            Get
                If _references IsNot Nothing Then Return _references
                Return If(Mode Is Nothing, Nothing, Mode.DocumentReferences)
            End Get
        End Property

        Public ReadOnly Property FullPath As String Implements ActivitiesApi.IDocument.FullPath
            Get
                Return _fullPath
            End Get
        End Property

        Public ReadOnly Property FileName As String Implements ActivitiesApi.IDocument.FileName
            Get
                Return IO.Path.GetFileName(_fullPath)
            End Get
        End Property

        Public ReadOnly Property ConfigurationName As String
            Get
                Return _configurationName
            End Get
        End Property

        Public ReadOnly Property ReferencedFeatureName As String
            Get
                Return _referencedFeatureName
            End Get
        End Property

        Public ReadOnly Property Document As IDocument
            Get
                Return _document
            End Get
        End Property

        Public ReadOnly Property Feature As IFeature
            Get
                Return _feature
            End Get
        End Property

        Public ReadOnly Property ReferencedConfiguration As IConfiguration
            Get
                Return _configuration
            End Get
        End Property

        Public ReadOnly Property Cache As Cache
            Get
                Return _cache
            End Get
        End Property

        Public ReadOnly Property ReferencedComponents As IEnumerable(Of Component)
            Get
                Return _components
            End Get
        End Property

        Public ReadOnly Property DocumentType As DocumentType
            Get
                Return _document.Type
            End Get
        End Property

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _isDisposed
            End Get
        End Property

        ''' <summary>
        ''' The row kind of the reference: a feature is a cut-list item, otherwise the document type.
        ''' </summary>
        Public ReadOnly Property SelectionType As SelectionType
            Get
                If _feature IsNot Nothing Then Return SelectionType.CutListItem
                If _document Is Nothing Then Return SelectionType.Unknown
                Select Case _document.Type
                    Case DocumentType.Part : Return SelectionType.Part
                    Case DocumentType.Assembly : Return SelectionType.Assembly
                    Case DocumentType.Drawing : Return SelectionType.Drawing
                End Select
                Return SelectionType.Unknown
            End Get
        End Property

        Public ReadOnly Property IsSheetMetal As Boolean Implements ActivitiesApi.IDocument.IsSheetMetal
            Get
                Return _document IsNot Nothing AndAlso _document.IsSheetMetal
            End Get
        End Property

        Public ReadOnly Property IsWeldment As Boolean Implements ActivitiesApi.IDocument.IsWeldment
            Get
                Return _document IsNot Nothing AndAlso _document.IsWeldment
            End Get
        End Property

        Public ReadOnly Property IsPart As Boolean Implements ActivitiesApi.IDocument.IsPart
            Get
                Return _document IsNot Nothing AndAlso _document.Type = DocumentType.Part
            End Get
        End Property

        Public ReadOnly Property IsAssembly As Boolean Implements ActivitiesApi.IDocument.IsAssembly
            Get
                Return _document IsNot Nothing AndAlso _document.Type = DocumentType.Assembly
            End Get
        End Property

        Public ReadOnly Property IsDrawing As Boolean Implements ActivitiesApi.IDocument.IsDrawing
            Get
                Return _document IsNot Nothing AndAlso _document.Type = DocumentType.Drawing
            End Get
        End Property

        Public ReadOnly Property IsVirtual As Boolean Implements ActivitiesApi.IDocument.IsVirtual
            Get
                Return _document IsNot Nothing AndAlso _document.GetIsVirtual()
            End Get
        End Property

        Public Property ValueSource As ActivitiesApi.VariableValueSource Implements ActivitiesApi.IVariableSource.ValueSource

        ''' <summary>
        ''' feature@configuration@file name, the parts that are set; for example "Config1@Bracket.sldprt".
        ''' </summary>
        Public ReadOnly Property Key As String Implements ActivitiesApi.IDocument.Key
            Get
                If _key Is Nothing Then
                    Dim sb As New System.Text.StringBuilder
                    If Not String.IsNullOrEmpty(_referencedFeatureName) Then sb.Append(_referencedFeatureName).Append("@")
                    If Not String.IsNullOrEmpty(_configurationName) Then sb.Append(_configurationName).Append("@")
                    sb.Append(FileName)
                    _key = sb.ToString()
                End If
                Return _key
            End Get
        End Property

        ''' <summary>
        ''' The name of the custom property that holds the unit of measure of the row.
        ''' </summary>
        Public ReadOnly Property UnitOfMeasureAttribute As String
            Get
                Return GetCustomPropertyText(UnitOfMeasurePropertyName)
            End Get
        End Property

        ''' <summary>
        ''' The number in the named custom property (invariant culture); Nothing when it is missing
        ''' or no number.
        ''' </summary>
        Public ReadOnly Property UnitOfMeasure(propertyName As String) As Double?
            Get
                Dim factor As Double
                If Double.TryParse(GetCustomPropertyText(propertyName), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, factor) Then
                    Return factor
                End If
                Return Nothing
            End Get
        End Property

        Public Function Read() As Boolean
            Return Read(CancellationToken.None, False)
        End Function

        ''' <summary>
        ''' Reads the document (again when refresh is set), resolves the configuration and the feature,
        ''' and makes the cache. False when the document can't be read.
        ''' </summary>
        Public Function Read(cancellationToken As CancellationToken, refresh As Boolean) As Boolean
            If refresh AndAlso _references IsNot Nothing Then _document = Nothing
            If _document Is Nothing Then
                Dim references = DocumentReferences
                If references Is Nothing Then Return False
                _document = references.GetDocument(_fullPath, _configurationName)
                If _document Is Nothing Then Return False
            End If
            If _configuration Is Nothing AndAlso Not String.IsNullOrEmpty(_configurationName) AndAlso _document.Configurations IsNot Nothing AndAlso _document.Configurations.ContainsKey(_configurationName) Then
                _configuration = _document.Configurations(_configurationName)
            End If
            If _feature Is Nothing AndAlso Not String.IsNullOrEmpty(_referencedFeatureName) AndAlso _document.Features IsNot Nothing AndAlso _document.Features.ContainsKey(_referencedFeatureName) Then
                _feature = _document.Features(_referencedFeatureName)
            End If
            If _cache Is Nothing Then _cache = New Cache(Me)
            Return True
        End Function

        ''' <summary>
        ''' Reads the components of the configuration: the referenced documents and, in a part, its
        ''' cut-list items (the bodies of the body folder with CutListReadMode.BodyFolder).
        ''' </summary>
        Public Sub ReadComponents(cutListMode As Activities.CutListReadMode, skipExcludeFromBom As Boolean, cancellationToken As CancellationToken)
            _components = Nothing
            If Not Read() Then Return
            Dim references = DocumentReferences
            Dim components As New List(Of Component)

            If _configuration IsNot Nothing Then
                For Each reference In _configuration.CreateReferenceReader().Read(cancellationToken)
                    If cancellationToken.IsCancellationRequested Then Return
                    If skipExcludeFromBom AndAlso reference.ExcludeFromBom Then Continue For
                    Dim child = references.GetReference(reference.ReferencedDocumentPath, reference.ReferencedConfigurationName)
                    components.Add(New Component(child, reference.IsSuppressed, reference.IsEnvelope, reference.IsVirtual, reference.ExcludeFromBom, reference.ComponentReference, reference.PartNumber))
                Next
            End If

            If _document.Type = DocumentType.Part AndAlso _feature Is Nothing Then
                Dim featureType = If(cutListMode = Activities.CutListReadMode.BodyFolder, Interfaces.Cad.FeatureType.BodyFeature, Interfaces.Cad.FeatureType.CutListItem)
                Dim features = _document.GetFeaturesByType(featureType)
                If features IsNot Nothing Then
                    For Each cutListFeature In features
                        If cancellationToken.IsCancellationRequested Then Return
                        If skipExcludeFromBom AndAlso cutListFeature.ExcludeFromCutList Then Continue For
                        Dim child = references.GetReference(_fullPath, _configurationName, cutListFeature.Name)
                        components.Add(New Component(child, False, False, False, cutListFeature.ExcludeFromCutList, cutListFeature.Name, Nothing))
                    Next
                End If
            End If

            _components = components
        End Sub

        ''' <summary>
        ''' The BOM row of the reference, through which activities read and write its variables.
        ''' </summary>
        Public Function ToBomRow() As BomRow
            If _bomRow Is Nothing Then
                Read()
                _bomRow = New BomRow(Mode, Me)
            End If
            Return _bomRow
        End Function

        Public Sub Open(discardDocumentNotifications As Boolean)
            _document.Open(discardDocumentNotifications)
        End Sub

        Public Sub Close()
            _document.Close()
        End Sub

        Public Function Save() As Boolean
            Return _document.Save()
        End Function

        ''' <summary>
        ''' Saves the document under the new name and reads the saved one in its place.
        ''' </summary>
        Public Function SaveAs(newFileName As String) As Boolean
            If _document.SaveAs(newFileName) Then
                _document = _document.Context.CreateDocumentReader(newFileName).Read(CancellationToken.None)
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' The custom property of the referenced configuration (of the document when there is none).
        ''' </summary>
        Friend Function FindCustomProperty(propertyName As String) As IParameter
            If Not Read() OrElse _document.Parameters Is Nothing Then Return Nothing
            Dim feature = CustomPropertiesFeature()
            If feature Is Nothing Then Return Nothing
            Return _document.Parameters(feature.CreateParameterInfo(propertyName), _configuration)
        End Function

        ''' <summary>
        ''' The feature that holds the custom properties: the cut-list item's own for a reference to
        ''' one, else the document's.
        ''' </summary>
        Friend Function CustomPropertiesFeature() As IFeature
            Dim features = If(_feature IsNot Nothing, _feature.ChildFeatures, _document.Features)
            Dim feature As IFeature = Nothing
            If features Is Nothing OrElse Not features.TryGetValue(Cad.Document.CustomPropertiesFeatureName, feature) Then Return Nothing
            Return feature
        End Function

        Private Function GetCustomPropertyText(propertyName As String) As String
            Dim parameter = FindCustomProperty(propertyName)
            If parameter Is Nothing OrElse parameter.Value Is Nothing Then Return Nothing
            Return Convert.ToString(parameter.Value, Globalization.CultureInfo.InvariantCulture)
        End Function

        Public Overrides Function ToString() As String
            Return Key
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If _isDisposed Then Return
            If _bomRow IsNot Nothing Then _bomRow.Dispose()
            If _cache IsNot Nothing Then _cache.Dispose()
            _isDisposed = True
        End Sub

    End Class

End Namespace
