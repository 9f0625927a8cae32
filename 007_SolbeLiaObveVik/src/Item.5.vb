' Represents one item in a bill of materials. It holds variable values backed by a BOM row and by
' its own cache. Each constructor subscribes NotifyOnNext to the global cache, to the item's own
' cache and, when there is one, to the row. NotifyOnNext forwards cache-value changes to the
' document references, and Dispose releases those subscriptions. Variable lookups try the item's
' own variables, then the internal row; ItemReference adds the referenced item as a last fallback.
' CreateVariable picks the proxy kind from the first matching assignment definition. ItemReference
' places an existing item under another parent and shares that item's id, rows and document
' references.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports CadDocument
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik

''' <summary>
''' Class representing a collection of properties values to be applied to a target item.
''' </summary>
Public Class Item
    Inherits VariableSource
    Implements SolbeLia.ObveVik.Activities.Api.IItem

    ''' <summary>
    ''' Creates a new instance of an item.
    ''' </summary>
    ''' <param name="definition"></param>
    ''' <param name="id"></param>
    Public Sub New(definition As TableItemDefinitionSection,
                   id As String,
                   mode As DocumentManagerMode)
        ' This constructor has no BOM row, so _row and _internalRow stay Nothing and the row-based
        ' members return their empty or zero defaults.
        MyBase.New(mode)
        Me._definition = definition
        Me._id = id

        ' The disposable from each subscription is kept in _subscriptions, so Dispose can detach
        ' this item from the global cache.
        Me._subscriptions.Add(mode.Application.GlobalCache.Subscribe(AddressOf Me.NotifyOnNext))
        ' The item cache built here has no parent cache, unlike the row-based and derived
        ' constructors.
        Me._itemCache = New Cache()
        Me._subscriptions.Add(Me._itemCache.Subscribe(AddressOf Me.NotifyOnNext))

        Me._documentReferences = mode.DocumentReferences
        ' The item is registered with the mode before _mode is assigned, so AddItem cannot rely on
        ' this item's _mode yet.
        mode.AddItem(Me)
        Me._mode = mode
    End Sub

    ''' <summary>
    ''' Creates a new instance of an Item.
    ''' </summary>
    ''' <param name="definition"></param>
    ''' <param name="id" />
    ''' <param name="row"></param>
    Public Sub New(definition As TableItemDefinitionSection,
                   id As String,
                   row As BomRow,
                   clearClassificationsByDefault As Boolean)
        ' Count is copied from the row; the other counts and quantities keep their field defaults
        ' until they are set from outside.
        MyBase.New(row.Mode)
        Me._count = row.Count
        Me._definition = definition
        Me._id = id

        Me._subscriptions.Add(row.GlobalCache.Subscribe(AddressOf Me.NotifyOnNext))
        ' The item cache is built from the referenced configuration's cache together with this
        ' item and its id.
        Me._itemCache = New Cache(row.ReferencedConfiguration.Cache, Me, Me._id)
        Me._subscriptions.Add(Me._itemCache.Subscribe(AddressOf Me.NotifyOnNext))

        Me._documentReferences = row.ReferencedDocument.DocumentReferences
        Me._mode = row.Mode
        row.Mode.AddItem(Me)
        ' The public BomRow is set only when there is no definition or the definition does not
        ' represent an item. For example, if definition.RepresentsItem is True, BomRow stays
        ' Nothing, so Level and SelectionType return 0 and FullPath is empty. Variables still
        ' resolve through _internalRow, which is always set here.
        If definition Is Nothing OrElse Not definition.RepresentsItem Then Me._row = row
        Me._internalRow = row
        ' Subscribing to the row itself routes row feeds into NotifyOnNext as well.
        Me._subscriptions.Add(row.Subscribe(AddressOf Me.NotifyOnNext))
    End Sub

    ''' <summary>
    ''' Creates a new instance of an Item.
    ''' </summary>
    ''' <param name="definition" />
    ''' <param name="parent"></param>
    Protected Sub New(definition As TableItemDefinitionSectionBase, parent As Item)
        ' A derived item copies its id, rows and mode from the given item, so Equals and
        ' GetHashCode treat it as equal to that item.
        MyBase.New(parent.Mode)
        Me._definition = definition
        Me._id = parent.Id
        Me._row = parent.BomRow
        Me._internalRow = parent._internalRow
        Me._mode = parent._mode
        ' The global-cache subscription is added only when the source item exposes a public row.
        If Me._row IsNot Nothing Then
            Me._documentReferences = Me._row.ReferencedDocument.DocumentReferences
            Me._subscriptions.Add(Me._row.GlobalCache.Subscribe(AddressOf Me.NotifyOnNext))
        End If
        Me._mode.AddItem(Me)
        ' The source item's document references replace any value assigned just above, so change
        ' notifications go wherever the source item's notifications go.
        Me._documentReferences = parent._documentReferences
        '  initialize the item cache here.
        Me._itemCache = New Cache(parent.ItemCache, Me, Me._id)
        Me._subscriptions.Add(Me._itemCache.Subscribe(AddressOf Me.NotifyOnNext))
    End Sub

    Friend ReadOnly Property Definition As TableItemDefinitionSectionBase
        Get
            Return Me._definition
        End Get
    End Property

    Protected Overridable ReadOnly Property IItem_Definition As SolbeLia.ObveVik.Activities.Api.IItemDefinition Implements SolbeLia.ObveVik.Activities.Api.IItem.Definition
        Get
            Return Me._definition
        End Get
    End Property

    Public ReadOnly Property SelectionType() As SelectionType
        Get
            ' When there is no public row, the zero value of SelectionType is returned.
            If Me.BomRow Is Nothing Then Return 0
            Return Me.BomRow.ReferencedConfiguration.SelectionType
        End Get
    End Property

    Public ReadOnly Property RepresentsItem As Boolean
        Get
            ' Without a definition, the result is True only when there is no public row. A
            ' definition of another type, such as a reference definition, gives False.
            If Me._definition Is Nothing Then Return Me.BomRow Is Nothing
            Dim itemDefinition = TryCast(Me._definition, TableItemDefinitionSection)
            If itemDefinition Is Nothing Then Return False
            Return itemDefinition.RepresentsItem
        End Get
    End Property

    Protected Overrides ReadOnly Property ISelection_Parent As ISelection
        Get
            Return Me.Parent
        End Get
    End Property

    Public Overrides ReadOnly Property DocumentType As DocumentType
        Get
            Return Me._internalRow.DocumentType
        End Get
    End Property

    Private ReadOnly Property IItem_Variables As IDictionary Implements SolbeLia.ObveVik.Activities.Api.IItem.Variables
        Get
            ' The item itself is returned as the dictionary of its variables.
            Return Me
        End Get
    End Property

    Public Overloads Property Count As Integer
        Get
            Return Me._count
        End Get

        Set(value As Integer)
            Me._count = value
        End Set
    End Property

    Public Overridable Overloads Property TotalCount As Integer
        Get
            Return Me._totalCount
        End Get

        Set(value As Integer)
            Me._totalCount = value
        End Set
    End Property

    Public Overloads Property Quantity As Double
        Get
            Return Me._quantity
        End Get

        Set(value As Double)
            Me._quantity = value
        End Set
    End Property

    ''' <summary>
    ''' This returns Nothing when there is no internal row; otherwise it passes the row's nullable
    ''' value through.
    ''' </summary>
    Public ReadOnly Property UnitOfMeasure() As Nullable(Of Double)
        Get
            If Me._internalRow Is Nothing Then Return Nothing
            Return Me._internalRow.UnitOfMeasure
        End Get
    End Property

    Public Overloads Property TotalQuantity As Double
        Get
            Return Me._totalQuantity
        End Get

        Set(value As Double)
            Me._totalQuantity = value
        End Set
    End Property

    Public Overloads Property Position As Integer
        Get
            Return Me._position
        End Get

        Set(value As Integer)
            Me._position = value
        End Set
    End Property

    Private ReadOnly Property IItem_Position As Integer Implements SolbeLia.ObveVik.Activities.Api.IItem.Position
        Get
            Return Me._position
        End Get
    End Property


    Public Overrides Property ValueSource As VariableValueSource
        Get
            Return Me._variableValueSource
        End Get

        Set(value As VariableValueSource)
            Me._variableValueSource = value
        End Set
    End Property

    Public ReadOnly Property Id As String
        Get
            Return Me._id
        End Get
    End Property

    Public ReadOnly Property References As Dictionary(Of String, ItemReference)
        Get
            Return Me._references
        End Get
    End Property

    Public ReadOnly Property ChildItems() As IEnumerable(Of IItem) Implements SolbeLia.ObveVik.Activities.Api.IItem.ChildItems
        Get
            ' The references are projected to the items they point at, so callers see the actual
            ' items rather than the reference wrappers.
            Return Me._references.Values.Select(Function(r) r.ReferencedItem)
        End Get
    End Property

    Public ReadOnly Property BomRow As BomRow
        Get
            Return Me._row
        End Get
    End Property

    Friend ReadOnly Property InternalBomRow As BomRow
        Get
            Return Me._internalRow
        End Get
    End Property

    Private ReadOnly Property IItem_BomRow As SolbeLia.ObveVik.Activities.Api.IBomRow Implements SolbeLia.ObveVik.Activities.Api.IItem.BomRow
        Get
            ' This uses the internal row, which can be set even when the public BomRow is Nothing.
            Return Me._internalRow
        End Get
    End Property

    Public ReadOnly Property Level As Integer
        Get
            If Me.BomRow Is Nothing Then Return 0
            ' For example, a row at level 2 with LevelOffset 1 gives 3. Without a public row the
            ' result is 0, whatever the offset.
            Return Me.BomRow.Level + Me._levelOffset
        End Get
    End Property

    Public Overloads Property LevelOffset As Integer
        Get
            Return Me._levelOffset
        End Get

        Set(value As Integer)
            Me._levelOffset = value
        End Set
    End Property

    Public ReadOnly Property ItemCache As Cache
        Get
            Return Me._itemCache
        End Get
    End Property

    Public Overridable ReadOnly Property ReferencedItemCache As Cache
        Get
            Return Me._itemCache
        End Get
    End Property

    Private ReadOnly Property IItem_Document As Activities.Api.IDocument Implements SolbeLia.ObveVik.Activities.Api.IItem.Document
        Get
            Return Me._internalRow.ReferencedDocument
        End Get
    End Property

    Private ReadOnly Property IItem_Parent As Activities.Api.IItem Implements SolbeLia.ObveVik.Activities.Api.IItem.Parent
        Get
            Return Me.Parent
        End Get
    End Property

    Public Overrides ReadOnly Property AllCacheItems As IEnumerable(Of CacheItem)
        Get
            ' A new list is built on every call, in this order: document cache items,
            ' configuration cache items, then the item's own cache items. ItemReference casts the
            ' result to List and appends to it.
            Dim items As New List(Of CacheItem)
            If Me.BomRow IsNot Nothing Then
                items.AddRange(Me.BomRow.ReferencedDocument.Cache.Items)
                items.AddRange(Me.BomRow.ReferencedConfiguration.Cache.Items)
            End If
            items.AddRange(Me.ItemCache.Items)
            Return items
        End Get
    End Property


#Region "Variables"

    Protected Overridable ReadOnly Property AssignmentDefinitions As IEnumerable(Of AssignVariableValueSection)
        Get
            ' Without a definition, an empty array is returned, so CreateVariable falls through to
            ' a plain ItemVariableProxy.
            If Me._definition Is Nothing Then Return New AssignVariableValueSection() {}
            Return Me._definition.CachedAssignmentDefinitions
        End Get
    End Property

    Default Public Overrides ReadOnly Property Variable(variableRef As String) As VariableProxy
        Get
            ' Variables found on the item take precedence; the internal row is consulted only when
            ' the base lookup returns Nothing.
            Dim local = MyBase.Variable(variableRef)
            If local Is Nothing AndAlso Me._internalRow IsNot Nothing Then
                local = Me._internalRow.Variable(variableRef)
            End If
            Return local
        End Get
    End Property

    Protected Overrides Function CreateVariable(definition As VariableSection) As VariableProxy
        ' Only the first assignment whose variable id matches decides the proxy. The priority is:
        ' a lookup table first, then a non-empty expression, then a source variable (writable or
        ' read-only, depending on WriteToSourceVariable). For example, an assignment that has both
        ' a LookupTable and an Expression yields a LookupVariableProxy.
        For Each assignment In Me.AssignmentDefinitions
            If assignment.Variable.Id = definition.Id Then
                If assignment.LookupTable Is Nothing Then
                    If String.IsNullOrEmpty(assignment.Expression) Then
                        If assignment.SourceVariable Is Nothing Then
                            Return New ItemVariableProxy(Me, definition)
                        Else
                            If assignment.WriteToSourceVariable Then
                                Return New AssignmentVariableProxy(Me, assignment, Me._internalRow)
                            Else
                                Return New ReadonlyAssignmentVariableProxy(Me, assignment, Me._internalRow)
                            End If
                        End If
                    Else
                        Return New ExpressionVariableProxy(Me, assignment, Me._internalRow)
                    End If
                Else
                    Return New LookupVariableProxy(Me, assignment, Me._internalRow)
                End If
            End If
        Next

        ' A variable with no matching assignment is stored on the item itself.
        Return New ItemVariableProxy(Me, definition)
    End Function

#End Region


    Public Overrides Overloads Function Subscribe(observer As IObserver(Of FeedBase)) As IDisposable
        Return MyBase.Subscribe(observer)
    End Function

#Region "protected"

    Private _itemCache As Cache
    Private _documentReferences As SolbeLia.Cad.Document.DocumentReferences

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The item cache is set to Nothing and the subscription list is cleared, so a second
        ' Dispose call does not dispose them again.
        MyBase.Dispose(disposing)
        If Me._itemCache IsNot Nothing Then
            Me._itemCache.Dispose()
            Me._itemCache = Nothing
        End If

        For Each s In Me._subscriptions
            s.Dispose()
        Next
        Me._subscriptions.Clear()
    End Sub

    Protected Overrides Sub NotifyOnNext(value As FeedBase)
        ' Every subscribed source ends up here. After the base handling, only
        ' CacheItemValueChangedFeed values are forwarded to the document references, with this
        ' item given as the sender.
        MyBase.NotifyOnNext(value)

        Dim itemFeed = TryCast(value, CacheItemValueChangedFeed)
        If itemFeed IsNot Nothing Then
            '  notify document references.
            Me._documentReferences.NotifyCacheItemChanged(Me, itemFeed)
        End If
    End Sub

    Public Overrides Function ToString() As String
        ' This produces the runtime type name followed by the id, for example "ItemReference 42".
        Return Me.GetType.Name & " " & Me._id
    End Function

    Protected Overrides ReadOnly Property ISelection_FullPath As String
        Get
            If Me.BomRow Is Nothing Then Return String.Empty
            Return Me.BomRow.FullPath
        End Get
    End Property

    Public Overrides ReadOnly Property ReferencedDocument As DocumentReference
        Get
            If Me.BomRow Is Nothing Then Return Nothing
            Return Me.BomRow.ReferencedDocument
        End Get
    End Property

    Protected Overrides Function ResolveStaticClassificationBitmask() As ClassificationBitmask
        ' Items without a public row, including those that represent items, get a fixed bitmask
        ' instead of a row classification.
        If Me.BomRow IsNot Nothing Then Return Me.BomRow.Classification
        Return 32768
    End Function

    Public Overrides ReadOnly Property ReferencedConfiguration As DocumentReference
        Get
            If Me.BomRow Is Nothing Then Return Nothing
            Return Me.BomRow.ReferencedConfiguration
        End Get
    End Property

#End Region

#Region "Hierarchy"

    Public Overridable ReadOnly Property Root As Item
        Get
            ' A plain item is its own root; ItemReference overrides this to climb its parents.
            Return Me
        End Get
    End Property

    Public Overridable ReadOnly Property Parent As Item
        Get
            ' Plain items have no parent; only ItemReference supplies one.
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property DefinitionName As String
        Get
            ' A reference without its own definition takes the name from the item it refers to,
            ' recursively through chained references.
            If Me._definition Is Nothing Then
                Dim itemReference = TryCast(Me, ItemReference)
                If itemReference IsNot Nothing Then
                    Return itemReference.ReferencedItem.DefinitionName
                Else
                    Return String.Empty
                End If
            End If
            Return Me._definition.Name
        End Get
    End Property

    Public Function IsDescendantOf(item As Item) As Boolean
        ' The walk starts at the parent, so an item is never its own descendant. If item is
        ' Nothing, the loop returns True once the chain runs out.
        Dim p = Me
        Do Until p Is Nothing
            p = p.Parent
            If p Is item Then Return True
        Loop
        Return False
    End Function

    Public Function IsParentOf(item As Item) As Boolean
        Dim p = Me
        Dim potentialDescendant = Me
        ' A reference compares the item it points at, so a parent that holds reference R to item B
        ' reports itself as parent of B.
        If TypeOf p Is ItemReference Then potentialDescendant = CType(p, ItemReference).ReferencedItem
        If potentialDescendant Is item Then Return True
        ' The search recurses through the reference tree depth-first and stops at the first match.
        For Each child In Me.References.Values
            If child.IsParentOf(item) Then Return True
        Next
        Return False
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing Then Return False
        ' Equality uses only the case-sensitive id, so a reference and the item it refers to
        ' compare equal.
        Return TypeOf obj Is Item AndAlso Me._id.Equals(CType(obj, Item)._id)
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' The hash comes from the id alone, which keeps it consistent with Equals.
        Return Me._id.GetHashCode()
    End Function

#End Region

#Region "members"

    ''' <summary>
    ''' This holds the disposables of every subscription made in the constructors; Dispose releases
    ''' them.
    ''' </summary>
    Private _subscriptions As List(Of IDisposable) = New List(Of IDisposable)
    Private _definition As TableItemDefinitionSectionBase
    Private _id As String

    ''' <summary>
    ''' Count starts at 1 unless the row constructor copies it from the row.
    ''' </summary>
    Private _count As Integer = 1
    Private _totalCount As Integer
    Private _quantity As Double
    Private _totalQuantity As Double
    Private _position As Integer = 1
    Private _levelOffset As Integer

    ''' <summary>
    ''' _row is the public BomRow and may be withheld; _internalRow is always the row used for
    ''' variables, unit of measure and the document.
    ''' </summary>
    Private _row As BomRow
    Private _internalRow As BomRow
    Private _mode As DocumentManagerMode

    Private _variableValueSource As SolbeLia.ObveVik.Activities.Api.VariableValueSource = VariableValueSource.ComputedValue

    ''' <summary>
    ''' These are the child references of this item; ChildItems and IsParentOf enumerate them.
    ''' </summary>
    Private _references As New Dictionary(Of String, ItemReference)

#End Region

End Class

''' <summary>
''' Class representing item reference (used in level calculations)
''' </summary>
Public Class ItemReference
    Inherits Item

    Friend Sub New(definition As TableItemReferenceDefinitionSection,
                   parent As Item,
                   referencedItem As Item,
                   Optional ignoreItemDefinition As Boolean = False)
        ' The referenced item is passed to the base as the source item, so this reference takes
        ' its id, rows, mode and document references, and its cache is built on the referenced
        ' item's cache. The hierarchy parent is stored separately below.
        MyBase.New(definition, referencedItem)
        Me._parent = parent
        Me._referencedItem = referencedItem

        ' This follows chains of references down to the first non-reference item. For example, R2
        ' referring to R1, which refers to B, resolves to B.
        Dim referenceRoot As Item = Me
        Do While referenceRoot IsNot Nothing
            If Not TypeOf referenceRoot Is ItemReference Then Exit Do
            referenceRoot = CType(referenceRoot, ItemReference).ReferencedItem
        Loop

        ' Subscribing to that underlying item forwards its feeds into this reference's
        ' NotifyOnNext.
        Me._referencedItemSubscription = referenceRoot.Subscribe(AddressOf Me.NotifyOnNext)
        Me._referencedItemCache = referenceRoot.ItemCache
        Me._ignoreItemDefinition = ignoreItemDefinition
    End Sub

    Public Overrides ReadOnly Property ReferencedItemCache As Cache
        Get
            Return Me._referencedItemCache
        End Get
    End Property

    Public Overrides ReadOnly Property Parent As Item
        Get
            Return Me._parent
        End Get
    End Property

    Public ReadOnly Property ReferencedItem As Item
        Get
            Return Me._referencedItem
        End Get
    End Property

    Public ReadOnly Property ReferenceKey As String
        Get
            ' For example, referenced id "B" under parent id "A" gives "B@@@A". A Nothing parent
            ' throws here.
            Return $"{Me.ReferencedItem.Id}@@@{Me.Parent.Id}"
        End Get
    End Property

    Private _properties As New Dictionary(Of String, Object)

    Public Function GetProperty(name As String) As Object
        ' Names are matched case-insensitively by uppercasing. A missing property gives
        ' String.Empty rather than Nothing.
        Dim key = name.ToUpperInvariant()
        If Me._properties.ContainsKey(key) Then Return Me._properties(key)
        Return String.Empty
    End Function

    Public Sub SetProperty(name As String, value As Object)
        ' This adds the value under the uppercased name, or overwrites an existing entry with that
        ' name.
        Dim nameUc = name.ToUpperInvariant()
        If Me._properties.ContainsKey(nameUc.ToUpperInvariant()) Then
            Me._properties(nameUc) = value
        Else
            Me._properties.Add(nameUc, value)
        End If

    End Sub

#Region "Overriding functionality"

    Public Overrides ReadOnly Property AllCacheItems As IEnumerable(Of CacheItem)
        Get
            ' The items of the underlying item's cache are appended after the document,
            ' configuration and own cache items.
            Dim items = CType(MyBase.AllCacheItems, List(Of CacheItem))
            items.AddRange(Me.ReferencedItemCache.Items)
            Return items
        End Get
    End Property

    Default Public Overrides ReadOnly Property Variable(variableRef As String) As VariableProxy
        Get
            ' The lookup order is: own variables, then the internal row, then the referenced
            ' item's own lookup.
            Dim local = MyBase.Variable(variableRef)
            If local Is Nothing Then
                Return Me.ReferencedItem.Variable(variableRef)
            End If
            Return local
        End Get
    End Property


    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The base Dispose releases the base subscriptions and the item cache. Here the
        ' subscription to the underlying item and this class's own subscription list are released.
        MyBase.Dispose(disposing)
        Me._referencedItemSubscription.Dispose()

        For Each d In Me._subscriptions
            d.Dispose()
        Next
    End Sub

    Public Overrides Property TotalCount As Integer
        Get
            ' Totals are read from and written to the referenced item, so every reference to the
            ' same item shares one TotalCount.
            Return Me._referencedItem.TotalCount
        End Get
        Set(value As Integer)
            Me._referencedItem.TotalCount = value
        End Set
    End Property

    Protected Overrides ReadOnly Property IItem_Definition As Activities.Api.IItemDefinition
        Get
            Return Me.ReferencedItem.Definition
        End Get
    End Property

    Protected Overrides ReadOnly Property AssignmentDefinitions As IEnumerable(Of AssignVariableValueSection)
        Get
            ' Both operands of And are evaluated. Union keeps the reference's own assignments
            ' first and drops duplicates, so CreateVariable prefers a reference assignment over
            ' the referenced item's one for the same variable.
            If Not Me._ignoreItemDefinition And Me.ReferencedItem.Definition IsNot Nothing Then
                Dim refItemAssignments = Me.ReferencedItem.Definition.CachedAssignmentDefinitions
                Return MyBase.AssignmentDefinitions.Union(refItemAssignments)
            End If
            Return MyBase.AssignmentDefinitions
        End Get
    End Property

    Public Overrides ReadOnly Property Root As Item
        Get
            Dim r As Item = Me
            ' This climbs the Parent chain until an item with no parent is reached, which is
            ' normally a plain Item.
            Do While r.Parent IsNot Nothing
                r = r.Parent
            Loop
            Return r
        End Get
    End Property

#End Region

#Region "members"

    Private ReadOnly _subscriptions As List(Of IDisposable) = New List(Of IDisposable)

    Private ReadOnly _parent As Item


    Private ReadOnly _referencedItem As Item

    ''' <summary>
    ''' This is the cache of the underlying non-reference item, not necessarily that of the
    ''' immediate referenced item.
    ''' </summary>
    Private ReadOnly _referencedItemCache As Cache
    ''' <summary>
    ''' When True, AssignmentDefinitions leaves out the referenced item's assignments.
    ''' </summary>
    Private ReadOnly _ignoreItemDefinition As Boolean

    Private ReadOnly _referencedItemSubscription As IDisposable

#End Region

End Class
End Namespace
