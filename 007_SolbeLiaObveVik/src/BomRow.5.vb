' BomRow wraps one document reference, either a configuration or a feature such as a cut-list
' body, as a node in a bill-of-materials tree and exposes it through IBomRow and ISelection. The
' constructor registers the row with its DocumentManagerMode and resolves the document-level and
' per-configuration references. It also subscribes to their caches, so cache notifications are
' passed on through NotifyOnNext. Variable values go through BomrowVariableProxy objects, which
' are created from the profile's variable definitions the first time a name is asked for. Keys,
' depth and several feature checks are worked out on first access and then cached, so they reflect
' the tree as it stood at that moment. ApplyChanges and CancelCanges commit or revert pending
' edits across both caches.
Imports System.Reactive.Linq
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik
''' <summary>
''' A BomRow contains an array of data read from one or more documents, which can then be used to create
''' a bill of materials.
''' </summary>
Public Class BomRow
    Inherits ObservableBase(Of FeedBase)
    Implements IVariableSource, ISelection, IBomRow

    Private _isSuppressed As Boolean
    Private _componentDisplayState As ComponentDisplayState
    Private _isEnvelope As Boolean
    Private _excludeFromBom As Boolean
    Private _isVirtual As Boolean
    ''' <summary>
    ''' Kept so Dispose can detach from the configuration cache; set for every row.
    ''' </summary>
    Private _configurationSubscription As IDisposable
    ''' <summary>
    ''' Only set for rows built from a configuration reference; stays Nothing for feature rows.
    ''' </summary>
    Private _documentSubscription As IDisposable
    Private _mode As DocumentManagerMode
    Private _documentReferences As DocumentReferenceDictionary
    Private _parent As BomRow
    ''' <summary>
    ''' Cached depth, Nothing until Level is first read.
    ''' </summary>
    Private _level As Integer?
    Private _children As New List(Of BomRow)
    Private _referencedConfiguration As DocumentReference
    Private _referencedDocument As DocumentReference
    ''' <summary>
    ''' One reference per configuration of the file; stays empty for rows built from a feature
    ''' reference.
    ''' </summary>
    Private _configurations As New List(Of DocumentReference)
    Private _activeConfiguration As DocumentReference
    ''' <summary>
    ''' Proxies keyed by variable reference, filled on demand by TryAddVariable and disposed with
    ''' the row.
    ''' </summary>
    Private _variables As New Dictionary(Of String, BomrowVariableProxy)

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="mode">The document manager that this row will be associated with.</param>
    ''' <param name="reference">The document reference that will be placed in this row</param>
    Public Sub New(mode As DocumentManagerMode, reference As DocumentReference)
        ' Root-row constructor: no parent, and every flag is False.
        Me.New(mode, Nothing, reference, False, False, False, False)
    End Sub

    Public Sub New(parent As BomRow, reference As DocumentReference, isSuppressed As Boolean, isEnvelope As Boolean, isVirtual As Boolean, excludeFromBom As Boolean)

        ' The parent must not be Nothing, because its Mode is read before delegating.
        Me.New(parent.Mode, parent, reference, isSuppressed, isEnvelope, isVirtual, excludeFromBom)

    End Sub

    ''' <summary>
    ''' The mode and all flags are stored before the reference is resolved, and the row is
    ''' registered with the mode before any configuration is read.
    ''' </summary>
    Private Sub New(mode As DocumentManagerMode, parent As BomRow, reference As DocumentReference, isSuppressed As Boolean, isEnvelope As Boolean, isVirtual As Boolean, excludeFromBom As Boolean)
        MyBase.New()
        _mode = mode
        _isSuppressed = isSuppressed
        _isEnvelope = isEnvelope
        _isVirtual = isVirtual
        _excludeFromBom = excludeFromBom
        _componentDisplayState = Me.ComponentDisplayState
        Me._parent = parent
        _documentReferences = _mode.DocumentReferences

        _referencedConfiguration = reference
        Mode.AddBomRow(Me)
        ' An empty feature name means the reference points at a configuration or the document, so
        ' every configuration of the file gets its own reference. Otherwise the row stands for a
        ' feature, and that single reference serves as document and active configuration.
        If String.IsNullOrEmpty(reference.ReferencedFeatureName) Then
            For Each config In ReferencedConfiguration.Document.Configurations.Values
                Dim configRef = _documentReferences.GetReference(ReferencedConfiguration.FullPath,
                                                config.Name, Nothing)
                ' The configuration with an empty name yields the document-level reference.
                If String.IsNullOrEmpty(config.Name) Then
                    Me._referencedDocument = configRef
                End If
                configRef.Read(False)
                ' This dereferences _referencedDocument on the same pass, so the empty-named
                ' configuration must be enumerated before any named one. The active configuration
                ' is matched by instance.
                If config Is Me._referencedDocument.Document.ActiveConfiguration Then
                    Me._activeConfiguration = configRef
                End If
                _configurations.Add(configRef)
            Next
            ' Changes in the document cache reach this row's subscribers.
            Me._documentSubscription = _referencedDocument.Cache.Subscribe(AddressOf Me.NotifyOnNext)
        Else
            ' Both fields hold the same instance here, which makes ValueSource report Document and
            ' ConfigurationCache return Nothing.
            _referencedDocument = reference
            _activeConfiguration = reference
        End If

        ' For feature rows this is the same cache as ReferencedDocument.Cache, so both reads of
        ' the row go through one cache.
        Me._configurationSubscription = ReferencedConfiguration.Cache.Subscribe(AddressOf Me.NotifyOnNext)
    End Sub

    Public ReadOnly Property GlobalCache As Library.Cache Implements IVariableSource.GlobalCache
        Get
            Return Mode.Application.GlobalCache


        End Get
    End Property

    ''' <summary>
    ''' Add variables from the profile missing in this component
    ''' </summary>
    Friend Sub TryAddVariable(variableRef As String)
        ' Reentrancy guard: if building or defaulting a proxy leads back into Variable for this
        ' row, the nested call returns without adding anything.
        If _addingVariable Then
            Return
        End If
        _addingVariable = True
        Try
            If Not _variables.ContainsKey(variableRef) Then
                ' The name is looked up as a child of the profile root's Variables section, and
                ' the result is cast to VariableSection.
                Dim variable = CType(CType(Me.Mode.Application.Profile.Root.Variables, ProfileSection).FindChild(variableRef), VariableSection)
                If variable IsNot Nothing Then
                    Dim proxy = New BomrowVariableProxy(Me, variable)
                    ' The default is applied only when a default exists and the current value is
                    ' empty, so an existing value is never overwritten.
                    If proxy.HasDefaultValue AndAlso String.IsNullOrEmpty(proxy.Value) Then
                        proxy.ApplyDefaultValue(False)
                    End If
                    ' When the profile has no such variable, nothing is stored, so every later
                    ' lookup of that name searches the profile again.
                    Me._variables.Add(variableRef, proxy)
                End If
            End If
        Finally
            ' In Finally, so the guard is cleared even when building the proxy throws.
            _addingVariable = False
        End Try
    End Sub



    ''' <summary>
    ''' True only while TryAddVariable is running for this row.
    ''' </summary>
    Private _addingVariable As Boolean = False

    Public ReadOnly Property IsSuppressed As Boolean

        Get
            Return _isSuppressed
        End Get

    End Property


    Public ReadOnly Property ComponentDisplayState As ComponentDisplayState

        Get
            ' The state is read from the reference's own ReferencedConfiguration. Show is the
            ' fallback whenever either reference is missing.
            If ReferencedConfiguration IsNot Nothing AndAlso ReferencedConfiguration.ReferencedConfiguration IsNot Nothing Then
                Return ReferencedConfiguration.ReferencedConfiguration.ComponentDisplayState
            End If

            Return ComponentDisplayState.Show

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

    Public ReadOnly Property ConfigurationCache As Cache
        Get
            ' Only configuration-based rows expose a separate configuration cache; feature rows
            ' return Nothing.
            If String.IsNullOrEmpty(_referencedConfiguration.ReferencedFeatureName) Then
                Return _referencedConfiguration.Cache
            End If
            Return Nothing
        End Get
    End Property


    Public ReadOnly Property ModelCache As Cache
        Get
            Return ReferencedDocument.Cache
        End Get
    End Property


    ''' <summary>
    ''' Debugging method
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ReferencedConfiguration.ToString()
    End Function

    Public ReadOnly Property Mode As DocumentManagerMode
        Get
            Return _mode
        End Get
    End Property

    Public ReadOnly Property FileName As String Implements ISelection.FileName
        Get
            Return ReferencedDocument.FileName
        End Get
    End Property


    Public ReadOnly Property FullPath As String Implements IBomRow.FullPath
        Get
            Return ReferencedDocument.FullPath
        End Get
    End Property

    ''' <summary>
    ''' The row that contains this row
    ''' </summary>
    Public ReadOnly Property Parent As BomRow
        Get
            Return _parent
        End Get
    End Property

    ''' <summary>
    ''' The depth of this component
    ''' </summary>
    Private ReadOnly Property Level As Integer Implements IBomRow.Level
        Get
            ' Counts this row and every ancestor, so a root row has level 1 and its child has
            ' level 2. The value is cached and is not updated if the parent chain changes
            ' afterwards.
            If Not _level.HasValue Then

                _level = 0
                Dim row As BomRow = Me
                Do
                    Me._level += 1
                    row = row.Parent
                Loop Until row Is Nothing

            End If
            Return _level.Value

        End Get

    End Property

    Private ReadOnly Property IBomRow_Parent(Optional obeyPromote As Boolean = False) As IBomRow Implements IBomRow.Parent
        Get

            ' Skips ancestors whose display state is Promote. For A (Show) > B (Promote) > C, C's
            ' parent becomes A. The result is Nothing when every ancestor promotes.
            If obeyPromote Then
                Dim row As BomRow = Me._parent
                Do While row IsNot Nothing AndAlso row.PromoteComponents
                    row = row.Parent
                Loop
                Return row
            End If
            Return Me._parent
        End Get
    End Property

    Public ReadOnly Property Children As List(Of BomRow)
        Get
            Return Me._children
        End Get
    End Property
    ''' <summary>
    ''' The configuration to be placed in this row
    ''' </summary>
    Public ReadOnly Property ReferencedConfiguration As DocumentReference
        Get
            Return Me._referencedConfiguration
        End Get
    End Property

    ''' <summary>
    ''' The document to which this configuration belongs
    ''' </summary>
    Public ReadOnly Property ReferencedDocument As DocumentReference
        Get
            Return Me._referencedDocument
        End Get

    End Property

    Private ReadOnly Property Document As IDocument Implements Activities.Api.IBomRow.Document
        Get
            Return _referencedDocument
        End Get
    End Property

    Public ReadOnly Property Configurations As IEnumerable(Of DocumentReference)
        Get
            Return Me._configurations
        End Get
    End Property

    Public ReadOnly Property ActiveConfiguration As DocumentReference
        Get
            Return Me._activeConfiguration
        End Get
    End Property


    ''' <summary>
    ''' Return a variable from this row
    ''' </summary>
    Public ReadOnly Property Variable(variableRef As String) As VariableProxy Implements IVariableSource.Variable, IBomRow.Variable
        Get
            ' An unknown name triggers one profile lookup; if it still isn't present, Nothing is
            ' returned.
            If Me._variables.ContainsKey(variableRef) = False Then
                Me.TryAddVariable(variableRef)
            End If
            If Me._variables.ContainsKey(variableRef) Then
                Return Me._variables(variableRef)
            End If
            Return Nothing
        End Get
    End Property


    ''' <summary>
    ''' Base disposal runs first, then both cache subscriptions are released, then every proxy.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)

        If Me._configurationSubscription IsNot Nothing Then
            Me._configurationSubscription.Dispose()
        End If
        If Me._documentSubscription IsNot Nothing Then
            Me._documentSubscription.Dispose()
        End If


        ' A copy of the values is enumerated, so the dictionary isn't walked while proxies are
        ' being disposed.
        For Each variable In Me._variables.Values.ToArray
            variable.Dispose()
        Next
        Me._variables.Clear()


    End Sub


    Public Property ValueSource As VariableValueSource Implements Activities.Api.IVariableSource.ValueSource
        Get
            ' Compares by instance: it is Document only when both references are the same object,
            ' as with feature rows. The setter ignores the value.
            If Me.ReferencedConfiguration Is Me.ReferencedDocument Then
                Return VariableValueSource.Document
            End If
            Return VariableValueSource.Configuration
        End Get

        Set(value As VariableValueSource)
        End Set

    End Property

    Public ReadOnly Property Key As String Implements IBomRow.Key

        Get
            Return Me.ReferencedConfiguration.Key
        End Get

    End Property

    Private _referenceKey As String
    Public ReadOnly Property ReferenceKey As String
        Get
            ' Built once, as "config@parentConfig" for child rows. For example, configuration key
            ' K under parent key P gives "K@P"; a root row uses K alone.
            If Me._referenceKey Is Nothing Then
                If Me._parent Is Nothing Then
                    Me._referenceKey = Me.ReferencedConfiguration.Key
                Else
                    Me._referenceKey = String.Format("{0}@{1}", Me.ReferencedConfiguration.Key,
                                     Me._parent.ReferencedConfiguration.Key)
                End If
            End If
            Return _referenceKey

        End Get
    End Property

    Private _instanceKey As String
    Public ReadOnly Property InstanceKey As String Implements ISelection.Key

        Get

            If Me._instanceKey Is Nothing Then
                If Me._parent Is Nothing Then
                    Me._instanceKey = Me.ReferenceKey
                Else
                    ' Siblings are matched by instance of ReferencedConfiguration, so repeated
                    ' placements of the same configuration under one parent are told apart by
                    ' their position.
                    Dim sameRows = Me._parent.Children.
                        Where(Function(row) row.ReferencedConfiguration Is Me.ReferencedConfiguration).
                        Select(Function(row) row)
                    ' The index is 1-based among matching siblings. The second of two K rows under
                    ' P gets "K<2>@P". The key is cached, so later reordering of Children does not
                    ' change it.
                    Dim index = sameRows.ToList().IndexOf(Me) + 1
                    Me._instanceKey = String.Format("{0}<{1}>@{2}", Me.ReferencedConfiguration.Key,
                                     index, Me._parent.ReferencedConfiguration.Key)
                End If
            End If
            Return _instanceKey

        End Get

    End Property


    Private ReadOnly Property ISelection_FullPath As String Implements ISelection.FullPath
        Get
            Return Me.FullPath
        End Get
    End Property

    Private ReadOnly Property ISelection_IsAssembly As Boolean Implements ISelection.IsAssembly, IBomRow.IsAssembly
        Get
            If Me.ReferencedDocument.DocumentType = DocumentType.Assembly Then
                Return True
            End If
            Return False
        End Get
    End Property


    Private ReadOnly Property ISelection_IsCutListItem As Boolean Implements ISelection.IsCutListItem, IBomRow.IsCutListItem
        Get
            ' A row is a cut-list item whenever its configuration reference carries a feature
            ' whose type is anything but NotACutListItem.
            If Me.ReferencedConfiguration.Feature Is Nothing OrElse _
               Me.ReferencedConfiguration.Feature.CutListItemType = CutListItemType.NotACutListItem Then
                Return False
            End If
            Return True
        End Get
    End Property

    Private ReadOnly Property ISelection_IsSheetMetalCutListItem As Boolean Implements ISelection.IsSheetMetalCutListItem, IBomRow.IsSheetMetalCutListItem
        Get
            ' Same test as for cut-list items, but only the SheetMetal type counts.
            If Me.ReferencedConfiguration.Feature Is Nothing OrElse _
               Me.ReferencedConfiguration.Feature.CutListItemType <> CutListItemType.SheetMetal Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Returns True if this is a part that has been declared a sheet metal part
    ''' </summary>
    Private ReadOnly Property ISelection_IsSheetMetalPart As Boolean Implements ISelection.IsSheetMetalPart
        Get
            ' Requires a plain part (not a cut-list item) whose document is loaded and flagged as
            ' sheet metal.
            If ISelection_IsPart = False OrElse Me.ReferencedDocument.Document Is Nothing OrElse Me.ReferencedDocument.Document.IsSheetMetal = False Then
                Return False
            End If
            Return True
        End Get
    End Property


    Private ReadOnly Property ISelection_IsWeldmentCutListItem As Boolean Implements ISelection.IsWeldmentCutListItem, IBomRow.IsWeldmentCutListItem
        Get
            ' Same test as for cut-list items, but only the Weldment type counts.
            If Me.ReferencedConfiguration.Feature Is Nothing OrElse _
               Me.ReferencedConfiguration.Feature.CutListItemType <> CutListItemType.Weldment Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Return True if this is a part that has been declared a weldment part
    ''' </summary>
    Private ReadOnly Property ISelection_IsWeldmentPart As Boolean Implements ISelection.IsWeldmentPart
        Get
            ' Requires a plain part (not a cut-list item) whose loaded document is flagged as a
            ' weldment.
            If ISelection_IsPart = False OrElse Me.ReferencedDocument.Document Is Nothing OrElse Me.ReferencedDocument.Document.IsWeldment = False Then
                Return False
            End If
            Return True
        End Get
    End Property


    Private ReadOnly Property ISelection_IsDrawing As Boolean Implements ISelection.IsDrawing, IBomRow.IsDrawing
        Get
            If Me.ReferencedDocument.DocumentType = DocumentType.Drawing Then
                Return True
            End If
            Return False
        End Get
    End Property


    Private ReadOnly Property ISelection_IsPart As Boolean Implements ISelection.IsPart, IBomRow.IsPart
        Get
            ' A cut-list item also lives in a part document, so it is excluded here to keep the
            ' two kinds apart.
            If Me.ReferencedDocument.DocumentType <> DocumentType.Part OrElse _
               ISelection_IsCutListItem = True Then
                Return False
            End If
            Return True
        End Get
    End Property

    Private _isExternallySavedCutListItem As Boolean?

    Private ReadOnly Property ISelection_IsExternallySavedCutListItem As Boolean Implements ISelection.IsExternallySavedCutListItem
        Get
            ' Computed once per row by scanning the document for externally saved body features;
            ' any match makes it True.
            If Not _isExternallySavedCutListItem.HasValue Then
                Dim features = ReferencedDocument.Document.GetFeaturesByType(FeatureType.ExternallySavedBody)
                _isExternallySavedCutListItem = (features.Count > 0)
            End If
            Return _isExternallySavedCutListItem.Value
        End Get

    End Property

    Private _isMirrorPart As Boolean?

    Private ReadOnly Property ISelection_IsMirrorPart As Boolean Implements ISelection.IsMirrorPart
        Get
            ' Cached the same way: True when the document has at least one mirror-part feature.
            If Not _isMirrorPart.HasValue Then
                Dim features = ReferencedDocument.Document.GetFeaturesByType(FeatureType.MirrorPart)
                _isMirrorPart = (features.Count > 0)
            End If
            Return _isMirrorPart.Value
        End Get

    End Property


    Private _isReferencingOtherParts As Boolean? = Nothing
    Private ReadOnly Property ISelection_IsReferencingOtherPart As Boolean Implements ISelection.IsReferencingOtherPart
        Get
            If Not _isReferencingOtherParts.HasValue Then
                ' True when the document reports one or more referenced documents; a Nothing
                ' result counts as False. The value is cached.
                Dim referencedDocs = _referencedDocument.Document.GetReferencedDocuments()
                If referencedDocs IsNot Nothing AndAlso referencedDocs.Count > 0 Then
                    _isReferencingOtherParts = True
                Else
                    _isReferencingOtherParts = False
                End If
            End If
            Return _isReferencingOtherParts.Value
        End Get


    End Property


    Private ReadOnly Property IBomRow_ReferencedConfigurationName As String Implements IBomRow.ReferencedConfigurationName
        Get
            ' Guards against a row whose configuration reference is not set yet.
            If Me.ReferencedConfiguration Is Nothing Then
                Return String.Empty
            End If
            Return Me.ReferencedConfiguration.ConfigurationName
        End Get
    End Property

    ''' <summary>
    ''' Return the ReferencedFeatureName from the ReferencedConfiguration,
    ''' or an empty string if the ReferencedConfiguration hasn't been assigned yet.
    ''' </summary>
    Private ReadOnly Property IBomRow_ReferencedFeatureName As String Implements IBomRow.ReferencedFeatureName
        Get
            If Me.ReferencedConfiguration Is Nothing Then
                Return String.Empty
            End If
            Return Me.ReferencedConfiguration.ReferencedFeatureName
        End Get
    End Property

    ''' <summary>
    ''' Return the position number of this part (1-based index within its parent's children).
    ''' </summary>
    Private ReadOnly Property IBomRow_PositionNumber As Integer Implements IBomRow.PositionNumber
        Get
            ' A root row is always position 1. A child's position follows its current place in the
            ' parent's Children list and is not cached; it is 0 if the row isn't in that list.
            If Me.Parent Is Nothing Then
                Return 1
            End If
            Dim pos = Me.Parent.Children.IndexOf(Me) + 1
            Return pos
        End Get
    End Property

    Private ReadOnly Property PromoteComponents As Boolean Implements IBomRow.PromoteComponents
        Get
            ' Read by IBomRow_Parent to skip this row when components are promoted.
            Return Me.ComponentDisplayState = ComponentDisplayState.Promote
        End Get
    End Property

    Private ReadOnly Property IBomRow_HideComponents As Boolean Implements IBomRow.HideComponents
        Get
            Return Me.ComponentDisplayState = ComponentDisplayState.Hide
        End Get
    End Property

    Private ReadOnly Property IBomRow_IsHidden As Boolean Implements IBomRow.IsHidden
        Get
            ' Only the direct parent's display state counts; a hiding grandparent does not hide
            ' this row.
            If Me.Parent Is Nothing Then
                Return False
            End If
            If Me.Parent.ComponentDisplayState = ComponentDisplayState.Hide Then
                Return True
            End If
            Return False
        End Get
    End Property

    Private ReadOnly Property IBomRow_IsSuppressed As Boolean Implements IBomRow.IsSuppressed
        Get
            Return Me.IsSuppressed
        End Get
    End Property

    ''' <summary>
    ''' Return the value of the given variable ref from this row.
    ''' </summary>
    Private Property ISelection_Item(variableRef As String) As String Implements ISelection.Item
        Get
            ' A missing variable reads as an empty string rather than Nothing.
            Dim variable = Me.Variable(variableRef)
            If variable Is Nothing Then
                Return String.Empty
            End If
            Return variable.Value
        End Get

        Set(value As String)
            ' Writing to a name the profile doesn't define is silently ignored.
            Dim variable = Me.Variable(variableRef)
            If variable IsNot Nothing Then
                variable.Value = value
            End If
        End Set
    End Property


    Public Overridable ReadOnly Property AllCacheItems As IEnumerable(Of CacheItem)
        Get
            ' Document items come first, then configuration items. For feature rows both
            ' references are the same object, so its items appear twice.
            Dim result As New List(Of CacheItem)
            result.AddRange(ReferencedDocument.Cache.Items)
            result.AddRange(ReferencedConfiguration.Cache.Items)
            Return result

        End Get

    End Property

    Public Sub CancelCanges()
        ' The filter is materialized before the loop, so reverting an item cannot change which
        ' items are visited.
        For Each item In (From cacheItem In AllCacheItems
                            Where cacheItem.HasChanges
                            Select cacheItem).ToArray()

            item.RevertChanges()

        Next

    End Sub

    Public Sub ApplyChanges()

        ' The changed items are snapshotted first for the same reason, then each is committed to
        ' its cache.
        For Each item In (From cacheItem In AllCacheItems
                            Where cacheItem.HasChanges
                            Select cacheItem).ToArray()

            item.Commit()

        Next

    End Sub

    Public ReadOnly Property IsItem As Boolean
        Get
            ' Always False for a plain row.
            Return False
        End Get
    End Property

End Class
End Namespace
