' BomRow is one node in a bill-of-materials tree: it points to its parent row, keeps its children
' in insertion order, and resolves the CAD document and configuration it stands for. A row is
' built either for a root document or from an IDocumentReference snapshot, which copies names,
' flags, display state and keys without opening anything. LoadDocument then resolves and reads the
' configuration and document references through Mode.DocumentReferences and subscribes their
' caches to NotifyOnNext; Dispose releases those subscriptions. Keys, levels and total counts are
' derived by walking the parent chain, so a row's parent must be set before these are read.
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik

Partial Public Class BomRow
    Inherits VariableSource
    Implements IBomRow

'Create a BomRow from a root document
#Region "Constructors"

    ''' <summary>
    ''' Root-row constructor: forwards to the fuller constructor with no parent, index 0, all flags
    ''' False and an empty component reference, passing the optional lookup function through.
    ''' </summary>
    Public Sub New(mode As DocumentManagerMode, reference As DocumentReference, Optional getRefrence As Func(Of String, String, DocumentReference) = Nothing)
        Me.New(mode, Nothing, 0, reference, False, False, False, False, String.Empty, getRefrence)
    End Sub

    ''' <summary>
    ''' Child-row constructor: reuses the parent's Mode and passes no lookup function to the fuller
    ''' constructor.
    ''' </summary>
    Public Sub New(parent As BomRow, reference As DocumentReference, index As Integer, isSuppressed As Boolean, isEnvelope As Boolean, isVirtual As Boolean, excludeFromBom As Boolean, componentReference As String)
        Me.New(parent.Mode, parent, index, reference, isSuppressed, isEnvelope, isVirtual, excludeFromBom, componentReference, Nothing)
    End Sub

    ''' <summary>
    ''' Builds a child row from an already-read document reference, copying its state field by
    ''' field; no document is opened or read here, which is left to LoadDocument.
    ''' </summary>
    Public Sub New(parent As BomRow, reference As IDocumentReference)
        MyBase.New(parent.Mode, reference.Variables, reference.ClassificationBitmask)
        _index = reference.Index
        _rowNumber = reference.RowNumber
        _name = reference.Name
        _featureName = _name
        ' Cut-list item names carry a suffix after the last hyphen that is dropped for the feature
        ' name, e.g. "Plate-2" gives "Plate"; the name is expected to contain a hyphen.
        If (reference.ClassificationBitmask And ClassificationBitmask.CutListItem) = ClassificationBitmask.CutListItem Then
            _featureName = _featureName.Substring(0, _featureName.LastIndexOf("-"c))
        End If
        _configurationName = reference.ReferencedConfigurationName
        _classificationBitmask = reference.ClassificationBitmask
        _isSuppressed = reference.IsSuppressed
        _isEnvelope = reference.IsEnvelope
        _isVirtual = reference.IsVirtual

        ' Reading this flag goes through COM and can fail; the failure is reported through
        ' SubmitError and the row is kept as included in the BOM rather than aborting
        ' construction.
        Try
            _excludeFromBom = reference.ExcludeFromBom
        Catch ex As System.Runtime.InteropServices.COMException
            Mode.Application.SubmitError(Me, "Failed to read Exclude from Bom information from {0}: {1}", reference.Key, ex.Message)
            _excludeFromBom = False
        End Try
        _componentReference = reference.ComponentReference

        ' LoadDocument later resolves one reference per configuration through this function, bound
        ' to the parent's Mode.
        _getReference = AddressOf parent.Mode.DocumentReferences.GetReference

        ' Cut-list item is tested before part, so a row that satisfies both is classified as a
        ' cut-list item; if none match, the selection type keeps its default value.
        If reference.IsCutListItem Then
            _selectionType = SelectionType.CutListItem
        ElseIf reference.IsPart Then
            _selectionType = SelectionType.Part
        ElseIf reference.IsAssembly Then
            _selectionType = SelectionType.Assembly
        ElseIf reference.IsDrawing Then
            _selectionType = SelectionType.Drawing
        End If

        ' A missing display state is normalised to None so PromoteComponents, HideComponents and
        ' IsHidden never see a null.
        Dim displayState As ComponentDisplayState? = reference.ComponentDisplayState
        If displayState.HasValue Then
            _componentDisplayState = reference.ComponentDisplayState.Value
        Else
            _componentDisplayState = ComponentDisplayState.None
        End If
        _parent = parent

        _fullPath = reference.ReferencedDocumentPath
        _fileName = IO.Path.GetFileName(_fullPath)
        _key = reference.Key
        ' The reference key is precomputed as "key@parentKey", so the ReferenceKey getter returns
        ' it without recomputing.
        _referenceKey = String.Format("{0}@{1}", _key, parent.Key)
        _massProperties = reference.MassProperties
    End Sub
#End Region

#Region "ISelection Implementation"
    Public ReadOnly Property SelectionType As SelectionType Implements ISelection.SelectionType
#End Region

    Public ReadOnly Property Index As Integer
        Get
            Return _index
        End Get
    End Property

    Public ReadOnly Property RowNumber As Integer
        Get
            Return _rowNumber
        End Get
    End Property

    ''' <summary>
    ''' Walks up to the top row and returns its document, or Nothing if that row has not been loaded
    ''' yet.
    ''' </summary>
    Friend Function RootDocument() As Interfaces.Cad.IDocument
        Dim rootRow = Me
        While rootRow.Parent IsNot Nothing
            rootRow = rootRow.Parent
        End While
        If rootRow.ReferencedDocument Is Nothing Then
            Return Nothing
        End If
        Return rootRow.ReferencedDocument.Document
    End Function

    ''' <summary>
    ''' Needs ReferencedDocument, so it only works after LoadDocument has run.
    ''' </summary>
    Friend Function GetPreviewBitmapBytes() As Byte()
        Return ReferencedDocument.Document.GetPreviewBitmapBytes()
    End Function

    ''' <summary>
    ''' Resolves and reads the references for this row. Cut-list rows use a single feature-level
    ''' reference as both configuration and document. Other rows read the configuration reference,
    ''' then one reference per configuration of its document, keeping the unnamed one as the
    ''' document reference and the one matching the active configuration. Both paths end by
    ''' subscribing to the configuration cache.
    ''' </summary>
    Friend Sub LoadDocument()
        Dim rootDoc As Interfaces.Cad.IDocument = RootDocument()

        If (_classificationBitmask And ClassificationBitmask.CutListItem) = ClassificationBitmask.CutListItem Then
            'There is no actual document to cache. Cache key will be floating cache block
            Dim cutlistName As String = _name
            ' The cut-list name is passed as the feature argument, so the reference points into
            ' the file rather than at a whole configuration.
            _referencedConfiguration = Me.Mode.DocumentReferences.GetReference(_fullPath, _configurationName, cutlistName, False)
            _referencedDocument = ReferencedConfiguration
            _referencedConfiguration.Read(Nothing, False)
        Else
            _referencedConfiguration = Me.Mode.DocumentReferences.GetReference(_fullPath, _configurationName, Nothing, False)
            ' Reads only when the document is not loaded yet, so a reference shared with another
            ' row is not read twice.
            If _referencedConfiguration.Document Is Nothing Then
                _referencedConfiguration.Read(Nothing, False)
            End If

            Dim closeConnection = False
            Try
                ' The connection is opened only if it was closed, and closeConnection records
                ' that, so the Finally block closes only a connection this method opened.
                If Not _referencedConfiguration.Document.ConnectionIsOpen Then
                    _referencedConfiguration.Document.OpenConnection(True)
                    closeConnection = True
                End If
                For Each config In _referencedConfiguration.Document.Configurations.Values
                    Dim reference = _getReference(ReferencedConfiguration.FullPath, config.Name)
                    ' The configuration with an empty name stands for the document itself and
                    ' becomes the document-level reference.
                    If String.IsNullOrEmpty(config.Name) Then
                        _referencedDocument = reference
                    End If
                    reference.Read(Nothing, False)
                    'Ensure active configuration is referenced properly
                    If config Is _referencedDocument.Document.ActiveConfiguration Then
                        _activeConfiguration = reference
                    End If
                    _configurations.Add(reference)
                Next
            Finally
                If closeConnection Then
                    ReferencedConfiguration.Document.CloseConnection()
                End If
            End Try

            ' The document cache subscription is taken only on this path; cut-list rows have no
            ' separate document reference, so Dispose checks it for Nothing.
            _documentSubscription = _referencedDocument.Cache.Subscribe(AddressOf NotifyOnNext)
        End If

        _configurationSubscription = ReferencedConfiguration.Cache.Subscribe(AddressOf NotifyOnNext)
    End Sub

    Public Property MassProperties As IMassProperties Implements IHasMassProperties.MassProperties
        Get
            Return _massProperties
        End Get
        Friend Set(value As IMassProperties)
            _massProperties = value
        End Set
    End Property

    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property FeatureName As String Implements IBomRow.FeatureName
        Get
            Return _featureName
        End Get
    End Property

    Public ReadOnly Property ConfigurationName As String Implements IBomRow.ConfigurationName
        Get
            Return _configurationName
        End Get
    End Property

    ''' <summary>
    ''' Reports None until LoadDocument has set the document reference.
    ''' </summary>
    Public Overrides ReadOnly Property DocumentType As Interfaces.Cad.DocumentType
        Get
            If ReferencedDocument Is Nothing Then
                Return DocumentType.None
            End If
            Return ReferencedDocument.DocumentType
        End Get
    End Property

    Protected Overrides ReadOnly Property ISelection_Parent As ISelection
        Get
            Return Me.Parent
        End Get
    End Property

    ''' <summary>
    ''' Variables of a row are created as BomrowVariableProxy instances bound to this row.
    ''' </summary>
    Protected Overrides Function CreateVariable(definition As VariableSection, initialValue As String) As VariableProxy
        Return New BomrowVariableProxy(Me, definition, initialValue)
    End Function

    Public ReadOnly Property GlobalCache As Cache Implements IBomRow.GlobalCache
        Get
            Return Mode.Application.GlobalCache
        End Get
    End Property

    Public ReadOnly Property ComponentReference As String
        Get
            Return _componentReference
        End Get
    End Property

    ''' <summary>
    ''' True if the component is suppressed
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property IsSuppressed As Boolean
        Get
            Return _isSuppressed
        End Get
    End Property

    Public ReadOnly Property ComponentDisplayState As ComponentDisplayState
        Get
            Return _componentDisplayState
        End Get
    End Property

    Public ReadOnly Property IsEnvelope As Boolean
        Get
            Return _isEnvelope
        End Get
    End Property

    Public ReadOnly Property ExcludeFromBom As Boolean
        Get
            Return _excludeFromBom
        End Get
    End Property

    Public ReadOnly Property IsVirtual As Boolean
        Get
            Return _isVirtual
        End Get
    End Property

    Public Property HasBeenRead As Boolean = False

    ''' <summary>
    ''' Returns the configuration cache only for whole-configuration references; a reference tied to
    ''' a feature (non-empty ReferencedFeatureName) yields Nothing, as does an unloaded row.
    ''' </summary>
    Public ReadOnly Property ConfigurationCache As Cache
        Get
            If _referencedConfiguration Is Nothing Then
                Return Nothing
            End If
            If String.IsNullOrEmpty(_referencedConfiguration.ReferencedFeatureName) Then
                Return _referencedConfiguration.Cache
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Skips configuration references whose own ReferencedConfiguration is Nothing before taking
    ''' their caches.
    ''' </summary>
    Public ReadOnly Property AllConfigurationsCaches As IEnumerable(Of Cache)
        Get
            Return Configurations.Where(Function(c) c.ReferencedConfiguration IsNot Nothing).[Select](Function(c) c.Cache)
        End Get
    End Property

    ''' <summary>
    ''' Nothing until LoadDocument has set the document reference.
    ''' </summary>
    Public ReadOnly Property ModelCache As Cache
        Get
            If _referencedDocument Is Nothing Then
                Return Nothing
            End If
            Return _referencedDocument.Cache
        End Get
    End Property


#Region "Overrides Object"

    ''' <summary>
    ''' Uses ReferencedConfiguration, so it needs LoadDocument to have run.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ReferencedConfiguration.ToString
    End Function

#End Region

#Region "Re-orderable BOM Implementation"

#Region "IBomRow Implementation"
    Public ReadOnly Property FileName As String Implements IBomRow.FileName
        Get
            Return _fileName
        End Get
    End Property

    Public ReadOnly Property FullPath As String Implements IBomRow.FullPath
        Get
            Return _fullPath
        End Get
    End Property

    ''' <summary>
    ''' Quantity of this row under its parent; TotalCount and EnumerateTotalCounts multiply these
    ''' counts up the tree.
    ''' </summary>
    Public Property Count As Integer
        Get
            Return _count
        End Get
        Set(value As Integer)
            _count = value
        End Set
    End Property

    Public ReadOnly Property Parent As BomRow
        Get
            Return _parent
        End Get
    End Property

    Public ReadOnly Property UnitOfMeasure As Double? Implements IBomRow.UnitOfMeasure
        Get
            ' Without a configuration reference the unit of measure comes from the initial
            ' variable values: UNIT_OF_MEASURE holds the name of another variable whose value is
            ' parsed with the invariant culture, e.g. UNIT_OF_MEASURE = "LENGTH" and LENGTH =
            ' "2.5" give 2.5; a missing variable or unparseable text gives Nothing.
            If ReferencedConfiguration Is Nothing Then
                'No configuration cache in flattened assembly
                If InitialVariableValues IsNot Nothing AndAlso InitialVariableValues.ContainsKey("UNIT_OF_MEASURE") Then
                    Dim unitOfMeasureAttribute As String = CStr(InitialVariableValues.Item("UNIT_OF_MEASURE"))
                    If InitialVariableValues.ContainsKey(unitOfMeasureAttribute) Then
                        Dim unitOfMeasureValue As String = CStr(InitialVariableValues.Item(unitOfMeasureAttribute))
                        Dim returnValue As Double = 0
                        If Double.TryParse(unitOfMeasureValue, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, returnValue) Then
                            Return returnValue
                        End If
                    End If
                End If
                Return Nothing
            End If
            ' The attribute name is looked up on the configuration first and on the document as a
            ' fallback; with neither there is no unit of measure.
            Dim unitOfMeasureAttribute_ As String = ReferencedConfiguration.UnitOfMeasureAttribute
            If String.IsNullOrWhiteSpace(unitOfMeasureAttribute_) Then
                unitOfMeasureAttribute_ = ReferencedDocument.UnitOfMeasureAttribute
                If String.IsNullOrWhiteSpace(unitOfMeasureAttribute_) Then
                    Return Nothing
                End If
            End If
            ' The value follows the same order: configuration first, document only when the
            ' configuration gives Nothing.
            Dim unitOfMeasure_ = ReferencedConfiguration.UnitOfMeasure(unitOfMeasureAttribute_)
            If unitOfMeasure_ Is Nothing Then
                unitOfMeasure_ = ReferencedDocument.UnitOfMeasure(unitOfMeasureAttribute_)
            End If
            Return unitOfMeasure_
        End Get
    End Property

    ''' <summary>
    ''' Computed once and cached; counts this row plus every ancestor, so a root is level 1 and its
    ''' direct child level 2.
    ''' </summary>
    Private ReadOnly Property Level As Integer Implements IBomRow.Level
        Get
            If Not _level.HasValue Then
                _level = 0
                Dim current = Me
                Do
                    _level += 1
                    current = current.Parent
                Loop While current IsNot Nothing
            End If
            Return _level.Value
        End Get
    End Property

    Private ReadOnly Property IBomRow_Parent(Optional obeyPromote As Boolean = False) As IBomRow Implements IBomRow.Parent
        Get
            ' With obeyPromote, ancestors whose components are promoted are skipped, so the row
            ' appears under the nearest non-promoting ancestor; if every ancestor promotes, the
            ' result is Nothing.
            If obeyPromote Then
                Dim promotedParent As BomRow = _parent
                Do While promotedParent IsNot Nothing AndAlso promotedParent.PromoteComponents
                    promotedParent = promotedParent.Parent
                Loop
                Return promotedParent
            End If
            Return _parent
        End Get
    End Property

    ''' <summary>
    ''' The key defaults to the child's own Key; a second child with an existing key is ignored and
    ''' the first one stays.
    ''' </summary>
    Friend Sub AddChild(child As BomRow, Optional key As String = Nothing)
        If key Is Nothing Then
            key = child.Key
        End If
        If Not _children.Contains(key) Then
            _children.Add(key, child)
        End If
    End Sub

    ''' <summary>
    ''' Position is insertion order in _children; an index outside the range makes OrderedDictionary
    ''' throw.
    ''' </summary>
    Friend Function GetChildByIndex(childRowIndex As Integer) As BomRow
        Return CType(_children.Item(childRowIndex), BomRow)
    End Function

    Friend Function GetChild(key As String) As BomRow
        If _children.Contains(key) Then
            Return CType(_children.Item(key), BomRow)
        End If
        Return Nothing
    End Function

    Public ReadOnly Property Children As IEnumerable(Of BomRow)
        Get
            Return _children.Values.Cast(Of BomRow)
        End Get
    End Property

    ''' <summary>
    ''' The key check is a quick reject; the loop then compares by reference, so a different row
    ''' stored under the same key still gives -1.
    ''' </summary>
    Friend Function IndexOf(child As BomRow) As Integer
        If _children.Contains(child.Key) Then
            Dim index As Integer = 0
            For Each value In _children.Values
                If value Is child Then
                    Return index
                End If
                index += 1
            Next
        End If
        Return -1
    End Function

    Public Overrides ReadOnly Property ReferencedConfiguration As DocumentReference
        Get
            Return _referencedConfiguration
        End Get
    End Property

    Public Overrides ReadOnly Property ReferencedDocument As DocumentReference
        Get
            Return _referencedDocument
        End Get
    End Property

    Private ReadOnly Property IBomRow_Document As Activities.Api.IDocument Implements IBomRow.Document
        Get
            Return _referencedDocument
        End Get
    End Property

    ''' <summary>
    ''' List of all DocumentReferenced for all configurations
    ''' </summary>
    Public ReadOnly Property Configurations As IEnumerable(Of DocumentReference)
        Get
            Return _configurations
        End Get
    End Property

    ''' <summary>
    ''' The Reference for the active configuration
    ''' </summary>
    Public ReadOnly Property ActiveConfiguration As DocumentReference
        Get
            Return _activeConfiguration
        End Get
    End Property

    ''' <summary>
    ''' Standard IDisposable
    ''' </summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)

        _referencedConfiguration = Nothing
        _referencedDocument = Nothing
        If _configurationSubscription IsNot Nothing Then
            _configurationSubscription.Dispose()
        End If
        If _documentSubscription IsNot Nothing Then
            _documentSubscription.Dispose()
        End If
    End Sub

    Public Overrides Property ValueSource As VariableValueSource
        Get
            ' The two references are the same object for cut-list rows, where LoadDocument assigns
            ' one reference to both, so values then come from the document.
            If ReferencedConfiguration Is ReferencedDocument Then
                Return VariableValueSource.Document
            End If
            Return VariableValueSource.Configuration
        End Get
        Set(value As VariableValueSource)
            Throw New NotImplementedException
        End Set
    End Property

#End Region

#End Region

#Region "Document Cache Identity"

    Public ReadOnly Property [Key] As String Implements IBomRow.Key
        Get
            Return _key
        End Get
    End Property

    ''' <summary>
    ''' Lazily built if the constructor did not set it: a root uses the configuration key, a child
    ''' uses "configKey@parentKey"; trace messages record whether it was generated or reused.
    ''' </summary>
    Public ReadOnly Property ReferenceKey As String
        Get
            Using New Library.TraceCategory()
                Trace.TraceInformation("Get reference key for bomrow '{0}'...", [Key])
                If _referenceKey Is Nothing Then
                    If _parent Is Nothing Then
                        _referenceKey = ReferencedConfiguration.Key
                    Else
                        _referenceKey = String.Format("{0}@{1}", ReferencedConfiguration.Key, _parent.Key)
                    End If
                    Trace.TraceInformation("Generated reference key '{0}'", _referenceKey)
                Else
                    Trace.TraceInformation("Already has a reference key '{0}'", _referenceKey)
                End If
            End Using
            Return _referenceKey
        End Get
    End Property

    Public ReadOnly Property InstanceKey() As String Implements IBomRow.InstanceKey
        Get
            If _instanceKey Is Nothing Then
                If _parent Is Nothing Then
                    _instanceKey = ReferenceKey
                Else
                    Dim instances = (From row In _parent.Children Where row.ReferencedConfiguration Is ReferencedConfiguration Select row).ToList
                    Dim instance = instances.IndexOf(Me) + 1
                    _instanceKey = String.Format("{0}<{1}>@{2}", ReferencedConfiguration.Key, instance, _parent.ReferencedConfiguration.Key)
                End If
            End If
            Return _instanceKey
        End Get
    End Property

#End Region

    Protected Overrides Function ResolveStaticClassificationBitmask() As ClassificationBitmask
        Dim staticClassificationBitmask As ClassificationBitmask
        ' With no feature the row is file level and the bits come from the document type; with a
        ' feature the row is feature level and the bits come from the cut-list item type.
        If ReferencedConfiguration.Feature Is Nothing Then   'File level or main part if feature selected
            'Nothing selected only set to File Level
            staticClassificationBitmask = staticClassificationBitmask Or ClassificationBitmask.FileLevel
            Select Case ReferencedDocument.DocumentType
                Case DocumentType.Part
                    ' CommonPart is set here, and any matching category below clears it.
                    staticClassificationBitmask = staticClassificationBitmask Or ClassificationBitmask.PartLevel Or ClassificationBitmask.SubAssemblyLevel Or ClassificationBitmask.CommonPart
                    If ReferencedDocument.Document.IsWeldment Then
                        staticClassificationBitmask = staticClassificationBitmask Or ClassificationBitmask.Weldment
                        staticClassificationBitmask = staticClassificationBitmask And Not ClassificationBitmask.CommonPart   'Only want to show one
                    End If
                    If ReferencedDocument.Document.IsSheetMetal Then
                        staticClassificationBitmask = staticClassificationBitmask Or ClassificationBitmask.SheetMetal
                        staticClassificationBitmask = staticClassificationBitmask And Not ClassificationBitmask.CommonPart   'Only want to show one
                    End If
                    Dim referencedDocuments As String() = _referencedDocument.Document.GetReferencedDocuments
                    ' Reference coordinate systems and reference points are checked only for parts
                    ' that reference other documents.
                    If referencedDocuments IsNot Nothing AndAlso referencedDocuments.Count > 0 Then
                        staticClassificationBitmask = staticClassificationBitmask Or ClassificationBitmask.EmbedPart
                        staticClassificationBitmask = staticClassificationBitmask And Not ClassificationBitmask.CommonPart   'Only want to show one
                        If _referencedDocument.Document.GetFeaturesByType(FeatureType.ReferenceCoordinateSystem).Count > 0 Then ' Reference coordinate systems
                            staticClassificationBitmask = staticClassificationBitmask Or ClassificationBitmask.ReferenceCoordinateSystem
                        End If
                        If _referencedDocument.Document.GetFeaturesByType(FeatureType.ReferencePoint).Count > 0 Then ' reference points
                            staticClassificationBitmask = staticClassificationBitmask Or ClassificationBitmask.ReferencePoint
                        End If
                    End If
                Case DocumentType.Assembly
                    staticClassificationBitmask = staticClassificationBitmask Or ClassificationBitmask.Assembly Or ClassificationBitmask.SubAssemblyLevel
                Case DocumentType.Drawing
                    staticClassificationBitmask = staticClassificationBitmask Or ClassificationBitmask.Drawing
            End Select
        Else
            'Derive item dependency bitmask
            staticClassificationBitmask = staticClassificationBitmask Or ClassificationBitmask.FeatureLevel
            ' Each known cut-list type adds the generic CutListItem bit plus its specific one; any
            ' other type keeps only FeatureLevel.
            Select Case ReferencedConfiguration.Feature.CutListItemType
                Case CutListItemType.Weldment  'Weldment 
                    staticClassificationBitmask = staticClassificationBitmask Or ClassificationBitmask.CutListItem
                    staticClassificationBitmask = staticClassificationBitmask Or ClassificationBitmask.WeldmentCutList
                Case CutListItemType.SheetMetal  'Sheet Metal Item
                    staticClassificationBitmask = staticClassificationBitmask Or ClassificationBitmask.CutListItem
                    staticClassificationBitmask = staticClassificationBitmask Or ClassificationBitmask.SheetMetalCutList
                Case CutListItemType.Hole
                    staticClassificationBitmask = staticClassificationBitmask Or ClassificationBitmask.CutListItem
                    staticClassificationBitmask = staticClassificationBitmask Or ClassificationBitmask.HolesCutList
            End Select
        End If

        Return staticClassificationBitmask
    End Function
#Region "IDataReference Implementation"

#End Region

#Region "IConfiguration Implementation"
#End Region

#Region "IDocument Implementation"

    Protected Overrides ReadOnly Property ISelection_FullPath As String
        Get
            Return Me.FullPath
        End Get
    End Property
#End Region

#Region "IBomRow Interface"
    Private ReadOnly Property IBomRow_ReferencedConfigurationName As String Implements IBomRow.ReferencedConfigurationName
        Get
            Return _configurationName
        End Get
    End Property
    Private ReadOnly Property IBomRow_ReferencedFeatureName As String Implements IBomRow.ReferencedFeatureName
        Get
            If ReferencedConfiguration Is Nothing Then
                Return String.Empty
            End If
            Return ReferencedConfiguration.ReferencedFeatureName
        End Get
    End Property

    ''' <summary>
    ''' The root is position 1; every other row reports -1.
    ''' </summary>
    Private ReadOnly Property IBomRow_PositionNumber As Integer Implements IBomRow.PositionNumber
        Get
            If Parent Is Nothing Then
                Return 1
            End If
            Return -1
        End Get
    End Property

    Private ReadOnly Property IBomRow_PromoteComponents As Boolean Implements IBomRow.PromoteComponents
        Get
            Return ComponentDisplayState = ComponentDisplayState.Promote
        End Get
    End Property

    Private ReadOnly Property IBomRow_HideComponents As Boolean Implements IBomRow.HideComponents
        Get
            Return ComponentDisplayState = ComponentDisplayState.Hide
        End Get
    End Property

    ''' <summary>
    ''' Only the direct parent's Hide state is checked; a hidden grandparent does not hide this row.
    ''' </summary>
    Private ReadOnly Property IBomRow_IsHidden As Boolean Implements IBomRow.IsHidden
        Get
            If Parent Is Nothing Then
                Return False
            End If
            If Parent.ComponentDisplayState = ComponentDisplayState.Hide Then
                Return True
            End If
            Return False
        End Get
    End Property

    Private ReadOnly Property IBomRow_IsSuppressed As Boolean Implements IBomRow.IsSuppressed
        Get
            Return IsSuppressed
        End Get
    End Property

    ''' <summary>
    ''' Document items come first, then configuration items; both references must be loaded.
    ''' </summary>
    Public Overrides ReadOnly Property AllCacheItems As IEnumerable(Of CacheItem)
        Get
            Dim allItems As New List(Of CacheItem)
            allItems.AddRange(ReferencedDocument.Cache.Items)
            allItems.AddRange(ReferencedConfiguration.Cache.Items)
            Return allItems
        End Get
    End Property
#End Region

#Region "ISelection Interface"
    ''' <summary>
    ''' The cast routes the call to the ISelection implementation, which these same-named properties
    ''' do not implement.
    ''' </summary>
    Public ReadOnly Property IsAssembly As Boolean
        Get
            Return CType(Me, ISelection).IsAssembly
        End Get
    End Property

    Public ReadOnly Property IsCutListItem As Boolean
        Get
            Return CType(Me, ISelection).IsCutListItem
        End Get
    End Property

    Public ReadOnly Property IsDrawing As Boolean
        Get
            Return CType(Me, ISelection).IsDrawing
        End Get
    End Property

    Public ReadOnly Property IsPart As Boolean
        Get
            Return CType(Me, ISelection).IsPart
        End Get
    End Property

    Public ReadOnly Property IsSheetMetalCutListItem As Boolean
        Get
            Return CType(Me, ISelection).IsSheetMetalCutListItem
        End Get
    End Property

    Public ReadOnly Property IsWeldmentCutListItem As Boolean
        Get
            Return CType(Me, ISelection).IsWeldmentCutListItem
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Multiplies the counts of this row and all its ancestors, e.g. counts 2 under 3 under a root
    ''' of 1 give 6.
    ''' </summary>
    Public ReadOnly Property TotalCount As Integer
        Get
            Dim current = Me
            Dim totalCount_ = 1
            Do
                totalCount_ *= current.Count
                current = current.Parent
            Loop While current IsNot Nothing
            Return totalCount_
        End Get
    End Property

#Region "IBomRow Implementation"

    ''' <summary>
    ''' Yields 1, then the running product of counts from this row upward, e.g. counts 2, 3 and 1
    ''' yield 1, 2, 6, 6; there is one more value than the row's level.
    ''' </summary>
    Public Iterator Function EnumerateTotalCounts() As IEnumerable(Of Integer) Implements IBomRow.EnumerateTotalCounts
        Dim current As BomRow = Me
        Dim spreadCounts As Integer = 1
        Yield spreadCounts
        Do
            spreadCounts *= current.Count
            Yield spreadCounts
            current = current.Parent
        Loop While current IsNot Nothing
    End Function

    ''' <summary>
    ''' Same test as IBomRow_PromoteComponents, read from the field directly.
    ''' </summary>
    ReadOnly Property PromoteComponents As Boolean
        Get
            Return _componentDisplayState = ComponentDisplayState.Promote
        End Get
    End Property

    ReadOnly Property HideComponents As Boolean
        Get
            Return _componentDisplayState = ComponentDisplayState.Hide
        End Get
    End Property

#End Region

#Region "Member Variables"
    'constructor variables
    'produced by constructors
    ''' <summary>
    ''' An OrderedDictionary keeps insertion order and allows lookup by key or by position.
    ''' GetChildByIndex, IndexOf and InstanceKey numbering depend on that order.
    ''' </summary>
    Private _children As New Specialized.OrderedDictionary

    'user controlled editable variables

#End Region

End Class

End Namespace
