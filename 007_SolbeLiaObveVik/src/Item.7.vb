' Represents an item in the manager mode's item model, optionally bound to a BOM row whose
' document and configuration it then reports. Each item owns an item cache and a list of
' subscriptions (global cache, row, own cache) that all feed NotifyOnNext. NotifyOnNext forwards
' cache value changes to the shared document references, and Dispose releases everything. Items
' link to other items through References of ItemReference objects, and equality depends on the id
' alone.
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
Public Class Item
    Inherits VariableSource
    Implements IItem

    ''' <summary>
    ''' Creates an item with no row: it reports level 0, no document or configuration, and
    ''' classifies as ROOT_ASSEMBLY. Its cache is a fresh standalone Cache.
    ''' </summary>
    Public Sub New(ByVal id As String, ByVal mode As DocumentManagerMode)
        MyBase.New(mode)
        Me._id = id
        Me._subscriptions.Add(mode.Application.GlobalCache.Subscribe(AddressOf Me.NotifyOnNext))
        Me._itemCache = New Cache
        Me._subscriptions.Add(Me._itemCache.Subscribe(AddressOf Me.NotifyOnNext))
        Me._documentReferences = mode.DocumentReferences
        mode.AddItem(Me)
        Me._mode = mode
    End Sub

    ''' <summary>
    ''' Creates an item bound to a BOM row; its cache is built over the row's configuration cache,
    ''' and it listens to the global cache, the row and its own cache.
    ''' </summary>
    Public Sub New(ByVal mode As DocumentManagerMode, ByVal id As String, ByVal row As BomRow, ByVal clearClassificationsByDefault As Boolean)
        MyBase.New(mode)
        Me._id = id
        Me._row = row
        Me._documentReferences = Me._row.ReferencedDocument.DocumentReferences
        Me._subscriptions.Add(row.GlobalCache.Subscribe(AddressOf Me.NotifyOnNext))
        Me._subscriptions.Add(row.Subscribe(AddressOf Me.NotifyOnNext))
        Me._itemCache = New Cache(row.ReferencedConfiguration.Cache, Me)

        Me._subscriptions.Add(Me._itemCache.Subscribe(AddressOf Me.NotifyOnNext))
        Me._mode = Me._row.Mode
        row.Mode.AddItem(Me)
    End Sub

    ''' <summary>
    ''' Lets derived types create an item that shares the parent's id, row and mode, with a cache
    ''' layered over the parent's item cache. _documentReferences ends up as the parent's, after any
    ''' value taken from the row.
    ''' </summary>
    Protected Sub New(ByVal mode As DocumentManagerMode, ByVal parent As Item)
        MyBase.New(mode)
        Me._id = parent.Id
        Me._row = parent.BomRow
        Me._mode = parent._mode
        If Me._row IsNot Nothing Then
            Me._documentReferences = Me._row.ReferencedDocument.DocumentReferences
            Me._subscriptions.Add(Me._row.GlobalCache.Subscribe(AddressOf Me.NotifyOnNext))
        End If
        Me._mode.AddItem(Me)
        Me._documentReferences = parent._documentReferences
        Me._itemCache = New Cache(parent.ItemCache, Me)
        Me._subscriptions.Add(Me._itemCache.Subscribe(AddressOf Me.NotifyOnNext))

    End Sub

    Public ReadOnly Property SelectionType As SelectionType
        Get
            If Me.BomRow Is Nothing Then Return SelectionType.None
            Return Me.BomRow.ReferencedConfiguration.SelectionType
        End Get
    End Property

    ''' <summary>
    ''' Starts at the enum's zero value; unlike BomRow, an item's source can be set.
    ''' </summary>
    Private _variableValueSource As VariableValueSource = 0

    Public Overrides Property ValueSource As VariableValueSource
        Get
            Return Me._variableValueSource
        End Get
        Set(value As VariableValueSource)
            Me._variableValueSource = value
        End Set
    End Property

    Private _id As String
    Public ReadOnly Property Id As String
        Get
            Return Me._id
        End Get
    End Property

    ''' <summary>
    ''' Every subscription taken by the constructors; disposed and cleared in Dispose.
    ''' </summary>
    Private ReadOnly _subscriptions As New List(Of IDisposable)

    ''' <summary>
    ''' Outgoing references to other items keyed by string; ChildItems and IsParentOf walk these.
    ''' </summary>
    Private ReadOnly _references As New Dictionary(Of String, ItemReference)
    Public ReadOnly Property References() As Dictionary(Of String, ItemReference)
        Get
            Return Me._references
        End Get
    End Property
    ''' <summary>
    ''' Yields the item each reference points to, not the ItemReference objects themselves.
    ''' </summary>
    Public ReadOnly Property ChildItems As IEnumerable(Of IItem) Implements IItem.ChildItems
        Get
            Return Me._references.Values.Select(Of Item)(Function(r As ItemReference) r.ReferencedItem)
        End Get
    End Property

    Public ReadOnly Property BomRow() As BomRow
        Get
            Return Me._row
        End Get
    End Property
    Private Readonly _row As BomRow
    Private ReadOnly Property IItem_BomRow As IBomRow Implements SolbeLia.ObveVik.Activities.Api.IItem.BomRow
        Get
            Return Me._row
        End Get
    End Property

    ''' <summary>
    ''' Row depth plus LevelOffset, e.g. a row at level 2 with offset 1 gives 3; an item with no row
    ''' reports 0 whatever the offset.
    ''' </summary>
    Public ReadOnly Property Level() As Integer Implements IItem.Level
        Get
            If Me.BomRow Is Nothing Then
                Return 0
            End If
            Return Me.BomRow.Level + Me._levelOffset
        End Get
    End Property

    Public Property LevelOffset() As Integer
        Get
            Return Me._levelOffset
        End Get
        Set(value As Integer)
            Me._levelOffset = value
        End Set
    End Property

    Private _levelOffset As Integer

    Public ReadOnly Property ItemCache() As Cache
        Get
            Return Me._itemCache
        End Get
    End Property

    Private _itemCache As Cache

    ''' <summary>
    ''' Overridden by ItemReference to expose the cache of the item at the end of its reference
    ''' chain.
    ''' </summary>
    Public Overridable ReadOnly Property ReferencedItemCache() As Cache
        Get
            Return Me._itemCache
        End Get
    End Property


    Private ReadOnly Property IItem_Document As SolbeLia.ObveVik.Activities.Api.IDocument Implements IItem.Document
        Get
            If Me._row Is Nothing Then Return Nothing
            Return Me._row.ReferencedDocument
        End Get
    End Property

    Private ReadOnly Property IItem_Parent As IItem Implements IItem.Parent
        Get
            Return Me.Parent
        End Get
    End Property

#Region " VariableSource "

    ''' <summary>
    ''' Row document and configuration cache items come first when a row is bound, then the item's
    ''' own cache items. The result is a List, which ItemReference casts and extends.
    ''' </summary>
    Public Overrides ReadOnly Property AllCacheItems As IEnumerable(Of CacheItem)
        Get
            Dim items As New List(Of CacheItem)
            If Me.BomRow IsNot Nothing Then
                items.AddRange(Me.BomRow.ReferencedDocument.Cache.Items)
                items.AddRange(Me.BomRow.ReferencedConfiguration.Cache.Items)
            End If
            items.AddRange(Me.ItemCache.Items)
            Return items
        End Get
    End Property

    Protected Overloads Overrides Function CreateVariable(ByVal definition As VariableSection) As VariableProxy
        Return New ItemVariableProxy(Me, definition)
    End Function

    Public Overrides Function Subscribe(ByVal observer As IObserver(Of FeedBase)) As IDisposable
        Return MyBase.Subscribe(observer)
    End Function

    ''' <summary>
    ''' Base disposal first, then the cache and every subscription; the cache is set to Nothing and
    ''' the list cleared, so a second call releases nothing again.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        If Me._itemCache IsNot Nothing Then
            Me._itemCache.Dispose()
            Me._itemCache = Nothing
        End If
        For Each subscription In Me._subscriptions
            subscription.Dispose()
        Next
        Me._subscriptions.Clear()
    End Sub

    ''' <summary>
    ''' Every notification passes through the base first; only cache value changes are also reported
    ''' to the shared document references, with this item as the source.
    ''' </summary>
    Protected Overrides Sub NotifyOnNext(ByVal value As FeedBase)
        MyBase.NotifyOnNext(value)
        Dim message As CacheItemValueChangedFeed = TryCast(value, CacheItemValueChangedFeed)
        If message IsNot Nothing Then
            Me._documentReferences.NotifyCacheItemChanged(Me, message)
        End If
    End Sub

    Public Overrides Function ToString() As String
        Return Me.GetType.Name & " " & Me._id
    End Function

    Protected Overrides ReadOnly Property ISelection_FullPath As String
        Get
            If Me.BomRow Is Nothing Then Return String.Empty
            Return Me.BomRow.FullPath
        End Get
    End Property
    Public Overrides ReadOnly Property ReferencedDocument() As DocumentReference
        Get
            If Me.BomRow Is Nothing Then Return Nothing
            Return Me.BomRow.ReferencedDocument
        End Get
    End Property

    Protected Overrides Function ResolveStaticClassificationBitmask() As ClassificationBitmask
        If Me.BomRow IsNot Nothing Then
            Return Me.BomRow.Classification
        End If
        Return ClassificationBitmask.ROOT_ASSEMBLY
    End Function

    Public Overrides ReadOnly Property ReferencedConfiguration As DocumentReference
        Get
            If Me.BomRow Is Nothing Then Return Nothing
            Return Me.BomRow.ReferencedConfiguration
        End Get
    End Property
#End Region


    Public Overridable ReadOnly Property Root() As Item
        Get
            Return Me
        End Get
    End Property

    Public Overridable ReadOnly Property Parent() As Item
        Get
            Return Nothing
        End Get
    End Property


    ''' <summary>
    ''' Walks the Parent chain starting at the parent, so an item is never its own descendant; a
    ''' plain Item has no parent and returns False.
    ''' </summary>
    Public Function IsDescendantOf(ByVal item As Item) As Boolean
        Dim testItem As Item = Me
        While testItem IsNot Nothing
            testItem = testItem.Parent
            If testItem Is item Then
                Return True
            End If
        End While
        Return False
    End Function

    ''' <summary>
    ''' True when this item, or for a reference the item it points to, is the given item, or when
    ''' any reference in References meets this test recursively.
    ''' </summary>
    Public Function IsParentOf(ByVal item As Item) As Boolean
        Dim source As Item = Me
        Dim parent As Item
        If TypeOf Me Is ItemReference Then
            parent = DirectCast(source, ItemReference).ReferencedItem
        Else
            parent = Me
        End If
        If parent Is item Then
            Return True
        End If
        For Each child As ItemReference In Me.References.Values
            If child.IsParentOf(item) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Equality and hash use only the id, so an ItemReference, which copies its referenced item's
    ''' id, equals that item and is the same dictionary key.
    ''' </summary>
    Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing Then
            Return False
        End If
        Return TypeOf obj Is Item AndAlso Me._id.Equals(DirectCast(obj, Item)._id)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return Me._id.GetHashCode
    End Function

End Class
End Namespace
