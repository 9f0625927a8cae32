' Represents one node of a bill-of-materials tree built over document references. Each row points
' at a configuration reference and resolves from it the document-level reference, the document's
' configurations and the active one, then registers itself with the manager mode. Rows form a tree
' through Parent and Children, and Level, position, keys and promote/hide behaviour are derived
' from that tree. Cache subscriptions taken in the constructor route change notifications into
' NotifyOnNext and are released in Dispose. Classification comes from the document type, or, for
' feature-backed rows, from the cut-list kind.
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
Public Class BomRow
    Inherits VariableSource
    Implements IBomRow

    ''' <summary>
    ''' Subscription to the configuration reference's cache; every row takes one at the end of the
    ''' constructor and releases it in Dispose.
    ''' </summary>
    Private _configurationSubscription As IDisposable
    ''' <summary>
    ''' Subscription to the document-level cache; it stays Nothing for drawings and feature rows,
    ''' where document and configuration are the same reference, which is why Dispose checks it for
    ''' Nothing.
    ''' </summary>
    Private _documentSubscription As IDisposable

    ''' <summary>
    ''' Creates a top-level row with no parent that is not suppressed, not an envelope, not virtual
    ''' and included in the BOM.
    ''' </summary>
    Public Sub New(ByVal mode As DocumentManagerMode, ByVal reference As DocumentReference)
        Me.New(mode, Nothing, reference, False, False, False, False)
        
    End Sub

    ''' <summary>
    ''' Creates a child row that takes its mode from the parent. It does not add itself to
    ''' parent.Children, yet PositionNumber and InstanceKey look the row up in that list.
    ''' </summary>
    Public Sub New(ByVal parent As BomRow, ByVal reference As DocumentReference, ByVal isSuppressed As Boolean, ByVal isEnvelope As Boolean, ByVal isVirtual As Boolean, ByVal excludeFromBom As Boolean)
        Me.New(parent.Mode, parent, reference, isSuppressed, isEnvelope, isVirtual, excludeFromBom)
    End Sub

    ''' <summary>
    ''' Shared constructor: flags first, then parent, reference list and configuration reference,
    ''' then registration with the mode and document resolution; ReadOnly fields such as
    ''' _referencedDocument and _activeConfiguration can only be assigned here.
    ''' </summary>
    Private Sub New(ByVal mode As DocumentManagerMode, ByVal parent As BomRow, ByVal reference As DocumentReference, ByVal isSuppressed As Boolean, ByVal isEnvelope As Boolean, ByVal isVirtual As Boolean, ByVal excludeFromBom As Boolean)
        MyBase.New(mode)
        Me._isSuppressed = isSuppressed
        Me._isEnvelope = isEnvelope
        Me._isVirtual = isVirtual
        Me._excludeFromBom = excludeFromBom
        Me._componentDisplayState = Me.ComponentDisplayState

        Me._parent = parent
        Me._documentReferences = mode.DocumentReferences
        Me._referencedConfiguration = reference

        mode.AddItem(Me)
        ' get the document level reference
        If String.IsNullOrEmpty(reference.ReferencedFeatureName) Then
            ' A drawing has no separate configurations to walk, so the drawing reference doubles
            ' as the document-level reference and no document cache subscription is taken.
            If Me.ReferencedConfiguration.Document.Type = DocumentType.Drawing Then
                Me._referencedDocument = Me._referencedConfiguration
            Else
                ' open the document
                Dim openedConnection As Boolean = False
                ' The connection is opened only when it is closed, and the flag makes the Finally
                ' block close only a connection opened here, leaving one that was already open as
                ' it was.
                Try
                    If Me._referencedConfiguration.Document.ConnectionIsOpen = False Then
                        Me._referencedConfiguration.Document.OpenConnection(True)
                        openedConnection = True
                    End If
                    ' Each configuration of the document gets its reference from the shared
                    ' DocumentReferences, keyed by the document's full path and the configuration
                    ' name; each is read and collected into Configurations.
                    For Each cfg As IConfiguration In Me._referencedConfiguration.Document.Configurations.Values
                        Dim cfgReference As DocumentReference = Me._documentReferences.GetReference(Me.ReferencedConfiguration.FullPath, cfg.Name, Nothing)
                        ' The configuration with an empty name stands for the document itself and
                        ' becomes the document-level reference.
                        If String.IsNullOrEmpty(cfg.Name) Then
                            Me._referencedDocument = cfgReference
                        End If
                        cfgReference.Read(False)
                        ' The active configuration is matched by object identity against the
                        ' document's ActiveConfiguration.
                        If cfg Is Me._referencedDocument.Document.ActiveConfiguration Then
                            Me._activeConfiguration = cfgReference
                        End If
                        Me._configurations.Add(cfgReference)
                    Next
                Finally
                    If openedConnection Then
                        Me.ReferencedConfiguration.Document.CloseConnection()
                    End If
                End Try

            End If
            ' Only document-level rows subscribe to the document cache. Feature rows and drawings rely on the
            ' configuration subscription below, because their document and configuration are the
            ' same reference.
            If Not System.Object.ReferenceEquals(Me._referencedDocument, Me._referencedConfiguration) Then
                Me._documentSubscription = Me._referencedDocument.Cache.Subscribe(AddressOf Me.NotifyOnNext)
            End If
        Else
            ' A non-empty feature name means the reference points at a feature inside a document,
            ' so the reference itself serves as document and active configuration, and
            ' Configurations stays empty.
            Me._referencedDocument = reference
            Me._activeConfiguration = reference
        End If
        ' Every row subscribes to its configuration cache; document-level rows therefore get
        ' notifications from both caches through the same NotifyOnNext.
        Me._configurationSubscription = Me.ReferencedConfiguration.Cache.Subscribe(AddressOf Me.NotifyOnNext)
    End Sub

    ''' <summary>
    ''' Builds the proxy for a variable definition, bound to this row.
    ''' </summary>
    Protected Overloads Overrides Function CreateVariable(definition As VariableSection) As VariableProxy
        Return New BomrowVariableProxy(Me, definition)
    End Function

    ''' <summary>
    ''' Application-wide cache reached through the mode; row-bound Items subscribe to it through
    ''' this property.
    ''' </summary>
    Public ReadOnly Property GlobalCache() As Cache
        Get
            Return Me.Mode.Application.GlobalCache
        End Get
    End Property

    Private ReadOnly _componentDisplayState As ComponentDisplayState
    Public ReadOnly Property IsSuppressed() As Boolean
        Get
            Return Me._isSuppressed
        End Get
    End Property

    Private ReadOnly _isSuppressed As Boolean
    ''' <summary>
    ''' Taken from the configuration reference's own ReferencedConfiguration; when either is missing
    ''' the row counts as SHOW. PromoteComponents, HideComponents and IsHidden all derive from this
    ''' value.
    ''' </summary>
    Public ReadOnly Property ComponentDisplayState() As ComponentDisplayState
        Get
            If Me.ReferencedConfiguration IsNot Nothing AndAlso Me.ReferencedConfiguration.ReferencedConfiguration IsNot Nothing Then
                Return Me.ReferencedConfiguration.ReferencedConfiguration.ComponentDisplayState
            End If
            Return ComponentDisplayState.SHOW
        End Get

    End Property

    Private ReadOnly _isEnvelope As Boolean
    Public ReadOnly Property IsEnvelope() As Boolean
        Get
            Return Me._isEnvelope
        End Get
    End Property

    Private ReadOnly _excludeFromBom As Boolean
    Public ReadOnly Property ExcludeFromBom() As Boolean
        Get
            Return Me._excludeFromBom
        End Get
    End Property

    Private ReadOnly _isVirtual As Boolean
    Public ReadOnly Property IsVirtual() As Boolean
        Get
            Return Me._isVirtual
        End Get
    End Property

    Public Property HasBeenRead As Boolean = False

    ''' <summary>
    ''' Configuration cache for document-level rows only; feature rows return Nothing, so callers
    ''' must handle a missing cache.
    ''' </summary>
    Public ReadOnly Property ConfigurationCache() As Cache
        Get
            If String.IsNullOrEmpty(Me._referencedConfiguration.ReferencedFeatureName) Then
                Return Me._referencedConfiguration.Cache
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Cache of the document-level reference; for drawings and feature rows it is the same object
    ''' as the configuration cache.
    ''' </summary>
    Public ReadOnly Property ModelCache() As Cache
        Get
            Return Me._referencedDocument.Cache
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Me.ReferencedConfiguration.ToString()

    End Function

    ''' <summary>
    ''' Path data comes from the document-level reference, so every configuration row of one
    ''' document reports the same file name and path.
    ''' </summary>
    Public ReadOnly Property FileName() As String
        Get
            Return Me.ReferencedDocument.FileName
        End Get
    End Property

    Public ReadOnly Property FullPath() As String
        Get
            Return Me.ReferencedDocument.FullPath
        End Get
    End Property

    Private ReadOnly _parent As BomRow
    Public ReadOnly Property Parent() As BomRow
        Get
            Return Me._parent
        End Get
    End Property

    ''' <summary>
    ''' Depth cached on first read.
    ''' </summary>
    Private _level As Integer?
    ''' <summary>
    ''' Counts this row and each ancestor, so a root row has level 1 and its grandchild level 3.
    ''' Parent is fixed at construction, so the cached value cannot go stale.
    ''' </summary>
    ReadOnly Property Level() As Integer Implements IBomRow.Level
        Get
            If Not Me._level.HasValue Then
                Me._level = 0
                Dim row As BomRow = Me
                While row IsNot Nothing
                    Me._level += 1
                    row = row.Parent
                End While
            End If
            Return Me._level.Value
        End Get
    End Property

    ''' <summary>
    ''' With obeyPromote, ancestors whose display state is PROMOTE are skipped: if the parent
    ''' promotes and the grandparent does not, the grandparent is returned; if every ancestor
    ''' promotes, Nothing is returned. Without it, the direct parent.
    ''' </summary>
    Private ReadOnly Property IBomRow_Parent(Optional ByVal obeyPromote As Boolean = False) As IBomRow Implements IBomRow.Parent
        Get
            If obeyPromote Then
                Dim row As BomRow = Me._parent
                While row IsNot Nothing AndAlso row.PromoteComponents
                    row = row.Parent
                End While
                Return row
            End If
            Return Me._parent
        End Get
    End Property

    ''' <summary>
    ''' Child rows in order; PositionNumber and InstanceKey depend on this order.
    ''' </summary>
    Private _children As New List(Of BomRow)
    Public ReadOnly Property Children() As List(Of BomRow)
        Get
            Return Me._children
        End Get
    End Property

    Private ReadOnly _referencedConfiguration As DocumentReference
    Public Overrides ReadOnly Property ReferencedConfiguration() As DocumentReference
        Get
            Return Me._referencedConfiguration
        End Get
    End Property


    Private ReadOnly _referencedDocument As DocumentReference
    Public Overrides ReadOnly Property ReferencedDocument() As DocumentReference
        Get
            Return Me._referencedDocument
        End Get
    End Property

    Private ReadOnly Property Document() As SolbeLia.ObveVik.Activities.Api.IDocument Implements IBomRow.Document
        Get
            Return Me._referencedDocument
        End Get
    End Property

    ''' <summary>
    ''' References of all the document's configurations; filled only for document-level rows that
    ''' are not drawings.
    ''' </summary>
    Private _configurations As New List(Of DocumentReference)
    Public ReadOnly Property Configurations() As IEnumerable(Of DocumentReference)
        Get
            Return Me._configurations
        End Get
    End Property

    ''' <summary>
    ''' Reference of the document's active configuration; for feature rows it is the row's own
    ''' reference, and drawings leave it Nothing.
    ''' </summary>
    Private ReadOnly _activeConfiguration As DocumentReference
    Public ReadOnly Property ActiveConfiguration() As DocumentReference
        Get
            Return Me._activeConfiguration
        End Get
    End Property

#Region " VariableSource "

    ''' <summary>
    ''' Base disposal runs first, then both cache subscriptions are released, so NotifyOnNext stops
    ''' receiving cache feeds.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        If Me._configurationSubscription IsNot Nothing Then Me._configurationSubscription.Dispose()
        If Me._documentSubscription IsNot Nothing Then Me._documentSubscription.Dispose()
    End Sub

    ''' <summary>
    ''' Configuration when document and configuration are one reference (drawings, feature rows),
    ''' otherwise Document; a row's source cannot be reassigned, and the setter throws.
    ''' </summary>
    Public Overrides Property ValueSource() As VariableValueSource
        Get
            If System.Object.ReferenceEquals(Me.ReferencedConfiguration, Me.ReferencedDocument) Then
                Return VariableValueSource.Configuration
            Else
                Return VariableValueSource.Document
            End If
        End Get
        Set(value As VariableValueSource)
            Throw New NotImplementedException()
        End Set
    End Property

    Public ReadOnly Property Key As String
        Get
            Return Me.ReferencedConfiguration.Key
        End Get
    End Property

    Private _referenceKey As String
    ''' <summary>
    ''' Cached key of the form configKey@parentConfigKey, e.g. A@B for a row on A under a row on B;
    ''' a root row uses its own key alone. Rows for the same configuration under one parent share
    ''' this key, which InstanceKey tells apart.
    ''' </summary>
    Public ReadOnly Property ReferenceKey As String
        Get
            If Me._referenceKey Is Nothing Then
                If Me._parent Is Nothing Then
                    Me._referenceKey = Me.ReferencedConfiguration.Key
                Else
                    Me._referenceKey = String.Format("{0}@{1}", Me.ReferencedConfiguration.Key, Me._parent.ReferencedConfiguration.Key)
                End If
            End If
            Return Me._referenceKey
        End Get
    End Property

    Private _instanceKey As String
    Public ReadOnly Property InstanceKey As String
        Get
            If Me._instanceKey Is Nothing Then
                If Me._parent Is Nothing Then
                    Me._instanceKey = Me.ReferenceKey
                Else
                    Dim instanceRows = From row As BomRow In Me._parent.Children Where row.ReferencedConfiguration Is Me.ReferencedConfiguration
                    Dim instanceIndex = instanceRows.ToList.IndexOf(Me) + 1
                    Me._instanceKey = String.Format("{0}<{1}>@{2}", Me.ReferencedConfiguration.Key, instanceIndex, Me._parent.ReferencedConfiguration.Key)
                End If
            End If
            Return Me._instanceKey
        End Get
    End Property

    ''' <summary>
    ''' Flags start at zero and are combined with Or. A row without a feature describes a whole
    ''' document: an assembly that references other documents and has a weldment feature gets
    ''' ROOT_ITEM, ASSEMBLY, LIST_ITEM, HAS_XREFS and IS_WELDMENT. IS_WELDMENT and IS_SHEETMETAL are
    ''' tested only when referenced documents exist.
    ''' </summary>
    Protected Overrides Function ResolveStaticClassificationBitmask() As ClassificationBitmask
        Dim bitmask As ClassificationBitmask
        If Me.ReferencedConfiguration.Feature Is Nothing Then
            bitmask = bitmask Or ClassificationBitmask.ROOT_ITEM
            Select Case Me.ReferencedDocument.DocumentType
                Case DocumentType.Assembly
                    bitmask = bitmask Or ClassificationBitmask.ASSEMBLY
                    bitmask = bitmask Or ClassificationBitmask.LIST_ITEM
                    If Me.ReferencedDocument.Document.IsWeldment Then
                        bitmask = bitmask Or ClassificationBitmask.WELDMENT_LISTITEM
                    End If
                    If Me.ReferencedDocument.Document.IsSheetMetal Then
                        bitmask = bitmask Or ClassificationBitmask.SHEETMETAL_LISTITEM
                    End If
                    Dim xrefs = Me._referencedDocument.Document.GetReferencedDocuments
                    If xrefs IsNot Nothing AndAlso xrefs.Count > 0 Then
                        bitmask = bitmask Or ClassificationBitmask.HAS_XREFS
                        If (Me._referencedDocument.Document.GetFeaturesByType(FeatureType.swFeatureNameID_Weldment).Count > 0) Then
                            bitmask = bitmask Or ClassificationBitmask.IS_WELDMENT
                        End If
                        If (Me._referencedDocument.Document.GetFeaturesByType(FeatureType.swFeatureNameID_SheetMetal).Count > 0) Then
                            bitmask = bitmask Or ClassificationBitmask.IS_SHEETMETAL
                        End If
                    End If
                Case DocumentType.Part
                    bitmask = bitmask Or ClassificationBitmask.PART Or ClassificationBitmask.LIST_ITEM
                Case DocumentType.Drawing
                    bitmask = bitmask Or ClassificationBitmask.DRAWING
            End Select
        Else
            ' Feature-backed rows are components; FEATURE adds CUTLISTITEM and SHEET_METAL,
            ' WELDMENT adds CUTLISTITEM, CUTLIST adds CUTLISTITEM and STRUCTURAL_MEMBER, and any
            ' other kind leaves only COMPONENT.
            bitmask = bitmask Or ClassificationBitmask.COMPONENT
            Select Case Me.ReferencedConfiguration.Feature.CutListItemType
                Case CutListItemType.FEATURE
                    bitmask = bitmask Or ClassificationBitmask.CUTLISTITEM
                    bitmask = bitmask Or ClassificationBitmask.SHEET_METAL
                Case CutListItemType.WELDMENT
                    bitmask = bitmask Or ClassificationBitmask.CUTLISTITEM
                Case CutListItemType.CUTLIST
                    bitmask = bitmask Or ClassificationBitmask.CUTLISTITEM
                    bitmask = bitmask Or ClassificationBitmask.STRUCTURAL_MEMBER
            End Select
        End If
        Return bitmask
    End Function

    Protected Overrides ReadOnly Property ISelection_FullPath As String
        Get
            Return Me.FullPath
        End Get
    End Property

    ''' <summary>
    ''' Empty string rather than Nothing when the row has no configuration reference.
    ''' </summary>
    Private ReadOnly Property BomRow_ReferencedConfigurationName As String Implements SolbeLia.ObveVik.Activities.Api.IBomRow.ReferencedConfigurationName
        Get
            If Me.ReferencedConfiguration Is Nothing Then Return String.Empty
            Return Me.ReferencedConfiguration.ConfigurationName
        End Get
    End Property

    Private ReadOnly Property BomRow_ReferencedFeatureName As String Implements SolbeLia.ObveVik.Activities.Api.IBomRow.ReferencedFeatureName
        Get
            If Me.ReferencedConfiguration Is Nothing Then Return String.Empty
            Return Me.ReferencedConfiguration.ReferencedFeatureName
        End Get
    End Property

    ''' <summary>
    ''' 1-based index in Parent.Children; a root row reports 1.
    ''' </summary>
    Private ReadOnly Property BomRow_PositionNumber As Integer Implements SolbeLia.ObveVik.Activities.Api.IBomRow.PositionNumber
        Get
            If Me.Parent Is Nothing Then Return 1
            Dim position = Me.Parent.Children.IndexOf(Me) + 1
            Return position
        End Get
    End Property

    ''' <summary>
    ''' True when this row's display state is PROMOTE; the promote-aware parent lookup skips such
    ''' rows.
    ''' </summary>
    Private ReadOnly Property PromoteComponents As Boolean Implements SolbeLia.ObveVik.Activities.Api.IBomRow.PromoteComponents
        Get
            Return Me.ComponentDisplayState = ComponentDisplayState.PROMOTE
        End Get
    End Property

    Private ReadOnly Property BomRow_HideComponents As Boolean Implements SolbeLia.ObveVik.Activities.Api.IBomRow.HideComponents
        Get
            Return Me.ComponentDisplayState = ComponentDisplayState.HIDE
        End Get
    End Property

    ''' <summary>
    ''' Hidden when the direct parent's display state is HIDE; grandparents are not consulted.
    ''' </summary>
    Private ReadOnly Property Bomrow_IsHidden As Boolean Implements SolbeLia.ObveVik.Activities.Api.IBomRow.IsHidden
        Get
            If Me.Parent Is Nothing Then Return False
            Return Me.Parent.ComponentDisplayState = ComponentDisplayState.HIDE
        End Get
    End Property

    Private ReadOnly Property BomRow_IsSuppressed As Boolean Implements SolbeLia.ObveVik.Activities.Api.IBomRow.IsSuppressed
        Get
            Return Me.IsSuppressed
        End Get
    End Property

    ''' <summary>
    ''' Document cache items first, then configuration cache items.
    ''' </summary>
    Public Overrides ReadOnly Property AllCacheItems As IEnumerable(Of CacheItem)
        Get
            Dim items As New List(Of CacheItem)
            items.AddRange(Me.ReferencedDocument.Cache.Items)
            items.AddRange(Me.ReferencedConfiguration.Cache.Items)
            Return items
        End Get
    End Property

    ''' <summary>
    ''' These flags delegate to the ISelection implementation from the base class; the cast selects
    ''' that interface's members instead of this class's same-named properties.
    ''' </summary>
    Public ReadOnly Property IsAssembly() As Boolean Implements SolbeLia.ObveVik.Activities.Api.IBomRow.IsAssembly
        Get
            Return CType(Me, ISelection).IsAssembly
        End Get
    End Property

    Public ReadOnly Property IsCutListItem() As Boolean Implements SolbeLia.ObveVik.Activities.Api.IBomRow.IsCutListItem
        Get
            Return CType(Me, ISelection).IsCutListItem
        End Get
    End Property

    Public ReadOnly Property IsDrawing() As Boolean Implements SolbeLia.ObveVik.Activities.Api.IBomRow.IsDrawing
        Get
            Return CType(Me, ISelection).IsDrawing
        End Get
    End Property

    Public ReadOnly Property IsPart() As Boolean Implements SolbeLia.ObveVik.Activities.Api.IBomRow.IsPart
        Get
            Return CType(Me, ISelection).IsPart
        End Get
    End Property

    Public ReadOnly Property IsSheetMetalCutListItem() As Boolean Implements SolbeLia.ObveVik.Activities.Api.IBomRow.IsSheetMetalCutListItem
        Get
            Return CType(Me, ISelection).IsSheetMetalCutListItem
        End Get
    End Property

    Public ReadOnly Property IsWeldmentCutListItem() As Boolean Implements SolbeLia.ObveVik.Activities.Api.IBomRow.IsWeldmentCutListItem
        Get
            Return CType(Me, ISelection).IsWeldmentCutListItem
        End Get
    End Property

#End Region
End Class
End Namespace
