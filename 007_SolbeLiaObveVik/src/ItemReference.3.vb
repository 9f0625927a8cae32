' An item that stands for another item under a given parent. It copies the referenced item's id,
' row and mode, layers its cache over that item's cache, and listens to the non-reference item at
' the end of the reference chain. Variable lookups fall back to the referenced item, and cache
' items include those of the chain's end.
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik
Public Class ItemReference
    Inherits Item

    Private ReadOnly _referencedItemSubscription As IDisposable
    Private ReadOnly _subscriptions As New List(Of IDisposable)

    ''' <summary>
    ''' The base constructor receives referencedItem as its parent. The loop follows ReferencedItem
    ''' links to the first non-reference item, so for R2 → R1 → A, R2 subscribes to A and exposes
    ''' A's item cache.
    ''' </summary>
    Friend Sub New(ByVal mode As DocumentManagerMode, ByVal parent As Item, ByVal referencedItem As Item)
        MyBase.New(mode, referencedItem)
        Me._parent = parent
        Me._referencedItem = referencedItem
        Dim referencedItemRoot As Item = Me
        While referencedItemRoot IsNot Nothing
            If Not (TypeOf referencedItemRoot Is ItemReference) Then
                Exit While
            End If
            referencedItemRoot = DirectCast(referencedItemRoot, ItemReference).ReferencedItem
        End While
        Me._referencedItemSubscription = referencedItemRoot.Subscribe(AddressOf Me.NotifyOnNext)
        Me._referencedItemCache = referencedItemRoot.ItemCache
    End Sub

    Private ReadOnly _referencedItemCache As Cache

    Public Overrides ReadOnly Property ReferencedItemCache() As Cache
        Get
            Return Me._referencedItemCache
        End Get
    End Property

    Private ReadOnly _parent As Item
    Public Overrides ReadOnly Property Parent() As Item
        Get
            Return Me._parent
        End Get
    End Property

    Private ReadOnly _referencedItem As Item
    Public ReadOnly Property ReferencedItem() As Item
        Get
            Return Me._referencedItem
        End Get
    End Property

    ''' <summary>
    ''' Appends the chain target's cache items after the base list of row and own cache items.
    ''' </summary>
    Public Overrides ReadOnly Property AllCacheItems As IEnumerable(Of CacheItem)
        Get
            Dim items = CType(MyBase.AllCacheItems, List(Of CacheItem))
            items.AddRange(Me.ReferencedItemCache.Items)
            Return items
        End Get
    End Property

    ''' <summary>
    ''' Looks the variable up on this reference first and falls back to the referenced item when
    ''' that yields Nothing.
    ''' </summary>
    Default Public Overrides ReadOnly Property Variable(ByVal variableRef As String) As VariableProxy
        Get
            Dim proxy As VariableProxy = MyBase.Variable(variableRef)
            If proxy Is Nothing Then
                Return Me.ReferencedItem.Variable(variableRef)
            Else
                Return proxy
            End If
        End Get
    End Property

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        Me._referencedItemSubscription.Dispose()
        For Each subscription In Me._subscriptions
            subscription.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Climbs Parent links to the topmost item; a plain Item has no parent, so the walk stops
    ''' there.
    ''' </summary>
    Public Overrides ReadOnly Property Root As Item
        Get
            Dim item As Item = Me
            While item.Parent IsNot Nothing
                item = item.Parent
            End While
            Return item
        End Get
    End Property

End Class
End Namespace
