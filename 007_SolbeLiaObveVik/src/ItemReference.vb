' Points at another item so that it can appear under a different parent, optionally with its own
' BOM row. Counts, the dummy flag, child items and unresolved variables are read from the
' referenced item. Parent, index and row number belong to the reference itself. The constructor
' follows chains of references to the first non-reference item, subscribes to that item's feed and
' shares its cache. Events from the directly referenced item are re-raised on the reference until
' it is disposed.
Imports SolbeLia.ObveVik.Profile
Imports SolbeLia.ObveVik.Activities
Imports System.Collections.Concurrent
Imports System.ComponentModel
Namespace SolbeLia.ObveVik
Public Class ItemReference
    Inherits Item

#Region "Constructors"

    ''' <summary>
    ''' Create an axuiliary reference
    ''' </summary>
    ''' <param name="definition">The definition of the item itself</param>
    ''' <param name="parent">The parent item containing this item</param>
    ''' <param name="referencedItem">The auxilary item to refernce</param>
    ''' <param name="index">The index within the parent item's references collection</param>
    ''' <remarks>this creates a reference without a bom, that reference if for an auxilary item</remarks>
    Friend Sub New(
        definition As TableItemReferenceDefinitionSection,
        parent As Item,
        referencedItem As Item,
        index As Integer,
        rowNumber As Integer,
        Optional ignoreItemDefinition As Boolean = False,
        Optional bomRow As BomRow = Nothing)

        ' The referenced item is passed to the base constructor.
        MyBase.New(definition, referencedItem)


        _parent = parent


        _referencedItem = referencedItem

        ' Walks through nested references. For example, reference A to reference B to item C ends
        ' at C, so A subscribes to C's feed and uses C's cache.
        Dim referencedRoot As Item = Me

        While referencedRoot IsNot Nothing

            If Not TypeOf referencedRoot Is ItemReference Then

                Exit While

            End If

            referencedRoot = (DirectCast(referencedRoot, ItemReference)).ReferencedItem

        End While

        _referencedItemSubscription =
            referencedRoot _
            .Subscribe(AddressOf NotifyOnNext)

        Me._referencedItemCache = referencedRoot.ItemCache

        Me._ignoreItemDefinition = ignoreItemDefinition
        Me._index = index
        Me._rowNumber = rowNumber
        ' Without an explicit row, InternalBomRow defers to the base value at each call. Otherwise
        ' it always returns the row passed in here.
        If bomRow Is Nothing Then
            _internalBomRow = Function() MyBase.InternalBomRow
        Else
            _internalBomRow = Function() bomRow
        End If

    End Sub

#End Region

#Region "Events"

#End Region

#Region "Properties"

    ''' <summary>
    ''' Reads and writes go straight to the referenced item, so all references to one item share the
    ''' flag.
    ''' </summary>
    Public Overrides Property IsDummy As Boolean
        Get
            Return ReferencedItem.IsDummy
        End Get
        Set(value As Boolean)
            ReferencedItem.IsDummy = value
        End Set
    End Property

    Private ReadOnly _internalBomRow As _
        Func(Of BomRow)

    Friend Overrides ReadOnly Property InternalBomRow As BomRow
        Get
            Return _internalBomRow()
        End Get
    End Property

    Public Overrides ReadOnly Property Index() As Integer
        Get
            Return _index
        End Get
    End Property

    ''' <summary>
    ''' Row number given at construction; it cannot be changed afterwards.
    ''' </summary>
    Private ReadOnly _rowNumber As Integer

    Public ReadOnly Property RowNumber() As Integer
        Get
            Return _rowNumber
        End Get
    End Property

    Private ReadOnly _index As Integer
    Private ReadOnly _referencedItemCache As Cache

    Private ReadOnly _ignoreItemDefinition As Boolean

    Public Overrides ReadOnly Property ReferencedItemCache() As Cache
        Get
            Return _referencedItemCache
        End Get
    End Property


    ''' <summary>
    ''' Declared WithEvents, so assigning it in the constructor hooks up the Handles methods below.
    ''' </summary>
    Private WithEvents _referencedItem As Item

    Public ReadOnly Property ReferencedItem() As Item
        Get
            Return _referencedItem
        End Get
    End Property


    Private _referencedItemSubscription As IDisposable

    Public Overrides ReadOnly Property ChildItems() As IEnumerable(Of Activities.Api.IItem)
        Get
            Return _referencedItem.ChildItems
        End Get
    End Property

    ''' <summary>
    ''' This type's own list, disposed in its Dispose override.
    ''' </summary>
    Private _subscriptions As New List(Of IDisposable)

    ''' <summary>
    ''' Extra properties per reference, with keys compared case-insensitively, so "Note" and "NOTE"
    ''' are the same key.
    ''' </summary>
    Private ReadOnly _properties As _
        New ConcurrentDictionary(Of String, Object)(System.StringComparer.InvariantCultureIgnoreCase)


    Dim _parent As Item

    Public Overrides ReadOnly Property Parent() As Item

        Get
            Return Me._parent
        End Get

    End Property

    ''' <summary>
    ''' Re-parents the reference without raising PropertyChanged.
    ''' </summary>
    Friend Sub ChangeParent(ByVal newParent As Item)
        Me._parent = newParent
    End Sub


    Public ReadOnly Property ReferenceKey() As String
        Get
            Return String.Format("{0}@@@{1}", Me.ReferencedItem.Id, Me.Parent.Id)
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when the name is not stored.
    ''' </summary>
    Public Function GetProperty(ByVal name As String) As Object
        Dim value As Object = Nothing
        Me._properties.TryGetValue(name, value)
        Return value
    End Function

    ''' <summary>
    ''' Adds the value or overwrites any existing value under the same case-insensitive name.
    ''' </summary>
    Public Sub SetProperty(ByVal name As String, ByVal value As Object)
        Me._properties.AddOrUpdate(name, Function() value, Function(key, previous) value)
    End Sub


#End Region


#Region "Overrides"

    ''' <summary>
    ''' Adds the end item's cache items to everything the base gathers.
    ''' </summary>
    Public Overrides ReadOnly Property AllCacheItems() As IEnumerable(Of CacheItem)
        Get
            Return MyBase.AllCacheItems.Union(Me.ReferencedItemCache.Items)
        End Get
    End Property

    ''' <summary>
    ''' Falls back to the referenced item's variable only when neither the reference nor its
    ''' internal row supplies one.
    ''' </summary>
    Default Public Overrides ReadOnly Property Variable(ByVal variableRef As String) As VariableProxy
        Get
            Dim result = MyBase.Variable(variableRef)

            If result IsNot Nothing Then Return result

            Return ReferencedItem(variableRef)
        End Get
    End Property

    ''' <summary>
    ''' After base disposal, the feed subscription is released and the event handlers are detached
    ''' from the referenced item, so the reference stops re-raising its events.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)

        If Me._referencedItemSubscription IsNot Nothing Then
            Me._referencedItemSubscription.Dispose()
            Me._referencedItemSubscription = Nothing
        End If

        For Each s In _subscriptions
            s.Dispose()
        Next

        If disposing AndAlso Me._referencedItem IsNot Nothing Then
            RemoveHandler Me._referencedItem.PropertyChanged, AddressOf _referencedItem_PropertyChanged
            RemoveHandler Me._referencedItem.VariableValueChanged, AddressOf _referencedItem_VariableValueChanged
        End If

    End Sub

    Private Sub _referencedItem_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _referencedItem.PropertyChanged
        OnPropertyChanged(e)
    End Sub

    ''' <summary>
    ''' Only variables that the reference itself holds are re-notified, so bindings on the reference
    ''' pick up the referenced item's change.
    ''' </summary>
    Private Sub _referencedItem_VariableValueChanged(sender As Object, e As VariableValueChangedEventArgs) Handles _referencedItem.VariableValueChanged
        If Me.HasVariable(e.VariableRef) Then
            Me(e.VariableRef).NotifyValueChanged()
        End If
    End Sub

    Public Overrides Property TotalCount() As Integer
        Get
            Return _referencedItem.TotalCount
        End Get
        Set(ByVal value As Integer)
            If _referencedItem.TotalCount <> value Then
                _referencedItem.TotalCount = value
                OnPropertyChanged(New PropertyChangedEventArgs("TotalCount"))
            End If
        End Set
    End Property

    Protected Overrides ReadOnly Property IItem_Definition As Activities.Api.IItemDefinition
        Get
            Return Me.ReferencedItem.Definition
        End Get
    End Property

    ''' <summary>
    ''' Unless told to ignore the item definition, the reference's own assignments come first and
    ''' the referenced item's follow. Union keeps that order, so CreateVariable's first-match rule
    ''' lets the reference's own assignment win for a shared variable.
    ''' </summary>
    Protected Overrides ReadOnly Property AssignmentDefinitions As IEnumerable(Of AssignVariableValueSection)
        Get
            If Not _ignoreItemDefinition And ReferencedItem.Definition IsNot Nothing Then
                Dim calls = ReferencedItem.Definition.CachedAssignmentDefinitions

                Return MyBase.AssignmentDefinitions.Union(calls)
            Else
                Return MyBase.AssignmentDefinitions
            End If
        End Get
    End Property


#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Follows Parent links up to the topmost item.
    ''' </summary>
    Public Overrides ReadOnly Property Root As Item
        Get
            Dim result As Item = Me

            While result.Parent IsNot Nothing
                result = result.Parent
            End While

            Return result
        End Get
    End Property
#End Region


End Class
End Namespace
