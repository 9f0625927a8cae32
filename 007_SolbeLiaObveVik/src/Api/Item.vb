' Wraps a bill-of-materials row as an observable item whose notifications merge changes from the
' row and from the item's own cache. Both Item constructors subscribe NotifyOnNext to these two
' sources, and Dispose releases the subscriptions. ItemReference reuses a referenced item's id and
' row, follows any chain of references to the first plain item, and forwards that item's
' notifications too. Variable proxies are created on first access and memoised per reference,
' either per item or, in VariableProxyDictionary, per profile.
Imports System.Reactive.Linq

Imports SolbeLia.Library
Imports SolbeLia.ObveVik.Profile

Namespace SolbeLia.ObveVik.Api

Public Class Item
    Inherits ObservableBase(Of CacheItemValueChangedFeed)

    Implements IVariableSource

    Private _bomRowSubscription As IDisposable
    Private _itemVariableSubscription As IDisposable

    Private _variableValueSource As VariableValueSource

    Private _id As String
    Private _references As New Dictionary(Of String, ItemReference)

    Private _row As BomRow
    Private _itemCache As Cache
    Private _variables As New Dictionary(Of String, ItemVariableProxy)

    Public Sub New(ByVal id As String, ByVal row As BomRow)
        _id = id
        _row = row

        ' Both subscriptions forward into NotifyOnNext, so observers of the item see row changes
        ' and cache changes on one stream.
        _bomRowSubscription = _row.Subscribe(AddressOf NotifyOnNext)
        _itemCache = New Cache(row.ReferencedConfiguration.Cache)
        _itemVariableSubscription = _itemCache.Subscribe(AddressOf NotifyOnNext)
    End Sub

    ''' <summary>
    ''' Takes its id and row from the given item and builds its cache from that item's ItemCache
    ''' instead of from the row's configuration.
    ''' </summary>
    Protected Sub New(parent As Item)
        _id = parent.Id
        _row = parent.BomRow
        _bomRowSubscription = _row.Subscribe(AddressOf NotifyOnNext)
        _itemCache = New Cache(parent.ItemCache)
        _itemVariableSubscription = _itemCache.Subscribe(AddressOf NotifyOnNext)
    End Sub

    Public Property ValueSource As VariableValueSource
        Get
            Return _variableValueSource
        End Get
        Set(value As VariableValueSource)
            _variableValueSource = value
        End Set
    End Property

    Public ReadOnly Property Id As String
        Get
            Return _id
        End Get
    End Property

    Public ReadOnly Property References As Dictionary(Of String, ItemReference)
        Get
            Return _references
        End Get
    End Property

    Public ReadOnly Property BomRow As BomRow
        Get
            Return _row
        End Get
    End Property

    Public ReadOnly Property ItemCache As Cache
        Get
            Return _itemCache
        End Get
    End Property

    Public Overridable ReadOnly Property ReferencedItemCache As Cache
        Get
            Return _itemCache
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return _id
    End Function

    Public ReadOnly Property Variable(variableRef As String) As VariableProxy
        Get
            ' Proxies are memoised, so repeated lookups of the same reference return the same
            ' instance.
            If _variables.ContainsKey(variableRef) Then
                Return _variables(variableRef)
            End If

            Dim definition = _row.Mode.Application.Profile.Root.Variables.FindChild(variableRef)
            ' Only references found in the profile's variable tree are accepted; any other
            ' reference throws.
            If definition Is Nothing Then Throw New ArgumentException("Invalid variable id: " + variableRef)

            Dim proxy As New ItemVariableProxy(Me, definition)
            _variables.Add(variableRef, proxy)
            Return proxy
        End Get
    End Property

    Public ReadOnly Property Variables As IEnumerable(Of VariableProxy) Implements IVariableSource.Variables
        Get
            ' Comes from the row, not from the proxies memoised by Variable.
            Return _row.Variables 
        End Get
    End Property

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        ' Base disposal runs first; then the forwarding subscriptions are released so the row and
        ' cache stop calling NotifyOnNext.
        If _itemVariableSubscription IsNot Nothing Then _itemVariableSubscription.Dispose()
        _bomRowSubscription.Dispose()
    End Sub
End Class

Public Class ItemReference
    Inherits Item

    Private _subscriptions As New List(Of IDisposable)
    Private _referencedItemSubscription As IDisposable
    Private _referencedItemCache As Cache
    Private _parent As Item
    Private _referencedItem As Item

    Friend Sub New(parent As Item, referencedItem As Item)
        ' Id and BomRow come from the referenced item, so a reference reports the referenced
        ' item's identity.
        MyBase.New(referencedItem)
        _parent = parent
        _referencedItem = referencedItem

        ' Follows nested references to the first item that is not an ItemReference. For example,
        ' R2 wrapping R1 wrapping plain P ends at P, so notifications and ReferencedItemCache come
        ' from P.
        Dim item = _referencedItem
        While item IsNot Nothing
            If TypeOf item Is ItemReference Then
                item = DirectCast(item, ItemReference).ReferencedItem
            Else
                Exit While
            End If
        End While

        _referencedItemSubscription = item.Subscribe(AddressOf NotifyOnNext)
        _referencedItemCache = item.ItemCache

    End Sub

    Public Overrides ReadOnly Property ReferencedItemCache As Cache
        Get
            Return _referencedItemCache
        End Get
    End Property

    Public ReadOnly Property Parent As Item
        Get
            Return _parent
        End Get
    End Property

    Public ReadOnly Property ReferencedItem As Item
        Get
            Return _referencedItem
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' Formats as the referenced id, "@", then the parent id, e.g. "B@A" for item B referenced
        ' from A.
        Return String.Format("{0}@{1}", _referencedItem.Id, _parent.Id)
    End Function

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        _referencedItemSubscription.Dispose()
        For Each subscription In _subscriptions
            subscription.Dispose()
        Next
    End Sub

End Class

Public MustInherit Class VariableProxyDictionary

    Private _profile As Profile.Profile
    Private _variableDefinitions As New Dictionary(Of String, VariableSection)
    Private _variables As New Dictionary(Of String, VariableProxy)

    Protected MustOverride Function CreateVariable(definition As VariableSection) As VariableProxy

    Public Sub New(profile As Profile.Profile)
        _profile = profile
        ' Indexes every profile variable definition by Id; Dictionary.Add throws if two
        ' definitions share an Id.
        For Each definition In _profile.Root.Variables.AllVariables
            _variableDefinitions.Add(definition.Id, definition)
        Next
    End Sub

    ''' <summary>
    ''' On first access, creates a proxy through the subclass's CreateVariable and memoises it. An
    ''' unknown reference throws KeyNotFoundException from the definitions lookup.
    ''' </summary>
    Default Public ReadOnly Property Variable(variableRef As String) As VariableProxy
        Get
            If _variables.ContainsKey(variableRef) Then Return _variables(variableRef)
            Dim definition = _variableDefinitions(variableRef)
            Dim proxy = CreateVariable(definition)
            _variables.Add(variableRef, proxy)
            Return proxy
        End Get
    End Property
End Class
End Namespace
