' Extends an item into a reference to another item placed under a parent. The base constructor
' receives the referenced item, so the reference inherits its id, rows, mode and a cache chained
' to that item's cache. The reference listens to the item at the end of the reference chain and
' uses that item's cache. Variables, assignment definitions and totals defer to the referenced
' item.
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik

    Partial Public Class ItemReference
        Inherits Item

        Friend Sub New(definition As TableItemReferenceDefinitionSection, parent As Item, referencedItem As Item, Optional ignoreItemDefinition As Boolean = False)
            MyBase.New(definition, referencedItem)
            _parent = parent
            _referencedItem = referencedItem
            Dim root As Item = Me
            ' Follows ReferencedItem links until a non-reference item is reached; for a reference
            ' to a reference to item X, the root is X.
            While root IsNot Nothing
                If TypeOf root Is ItemReference Then
                    root = DirectCast(root, ItemReference).ReferencedItem
                Else
                    Exit While
                End If
            End While
            _referencedItemSubscription = root.Subscribe(AddressOf NotifyOnNext)

            ' The end item's cache is what ReferencedItemCache and AllCacheItems expose.
            _referencedItemCache = root.ItemCache
            _ignoreItemDefinition = ignoreItemDefinition
            ' This constructor takes no row, so the base row is read on every access.
            _internalBomRow = Function() MyBase.InternalBomRow
        End Sub

        Public Overrides ReadOnly Property ReferencedItemCache As Cache
            Get
                Return _referencedItemCache
            End Get
        End Property

        Public Overrides ReadOnly Property Parent As Item
            Get
                Return _parent
            End Get
        End Property
        Public ReadOnly Property ReferencedItem As Item
            Get
                Return _referencedItem
            End Get
        End Property


        Public ReadOnly Property ReferenceKey As String
            Get
                ' For a referenced item "B" under parent "A" the key is "B@@@A".
                Return String.Format("{0}@@@{1}", ReferencedItem.Id, Parent.Id)
            End Get
        End Property
        Public Function GetProperty(name As String) As Object
            ' Keys are stored upper-cased, so names differing only by case share one entry; a
            ' missing name yields an empty string, not Nothing.
            Dim key As String = name.ToUpperInvariant()

            If _properties.ContainsKey(key) Then
                Return _properties(key)

            End If
            Return String.Empty
        End Function

        Public Sub SetProperty(name As String, value As Object)
            Dim key As String = name.ToUpperInvariant()
            If _properties.ContainsKey(key.ToUpperInvariant()) Then
                _properties(key) = value

            Else
                _properties.Add(key, value)
            End If

        End Sub


        Public Overrides ReadOnly Property AllCacheItems As IEnumerable(Of CacheItem)
            Get
                ' Relies on the base returning a List; the end item's cache items are appended
                ' after the document, configuration and own cache items.
                Dim cacheItems = DirectCast(MyBase.AllCacheItems, List(Of CacheItem))
                cacheItems.AddRange(Me.ReferencedItemCache.Items)

                Return cacheItems
            End Get
        End Property

        Default Public Overrides ReadOnly Property Variable(variableRef As String) As VariableProxy
            Get
                ' The reference's own lookup, including its internal row, comes first, and the
                ' referenced item is asked only when that yields Nothing.
                Dim proxy As VariableProxy = MyBase.Variable(variableRef)
                If proxy Is Nothing Then
                    Return Me.ReferencedItem.Variable(variableRef)

                Else
                    Return proxy
                End If
            End Get
        End Property

        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)

            _referencedItemSubscription.Dispose()
            For Each disposable As IDisposable In _subscriptions
                disposable.Dispose()
            Next

        End Sub

        ''' <summary>
        ''' Totals live on the referenced item, so every reference to the same item reads and writes
        ''' one shared value.
        ''' </summary>
        Public Overrides Property TotalCount As Integer
            Get
                Return _referencedItem.TotalCount
            End Get
            Set(value As Integer)
                _referencedItem.TotalCount = value
            End Set
        End Property

        Protected Overrides ReadOnly Property IItem_Definition As IItemDefinition
            Get
                ' Callers of IItem see the referenced item's definition, not the reference's own.
                Return ReferencedItem.Definition
            End Get
        End Property
        Protected Overrides ReadOnly Property AssignmentDefinitions As IEnumerable(Of AssignVariableValueSection)
            Get
                ' Union keeps this reference's assignments first and drops duplicates, and
                ' CreateVariable takes the first match, so the reference's own assignment for a
                ' variable wins over the referenced item's.
                If Not _ignoreItemDefinition And Not ReferencedItem.Definition Is Nothing Then
                    Dim referencedItemAssignmentDefinitions = ReferencedItem.Definition.CachedAssignmentDefinitions
                    Return MyBase.AssignmentDefinitions.Union(referencedItemAssignmentDefinitions)
                Else
                    Return MyBase.AssignmentDefinitions

                End If

            End Get
        End Property

        Public Overrides ReadOnly Property Root As Item
            Get
                ' Walks Parent links up to the first item with no parent and returns that item.
                Dim current As Item = Me
                While current.Parent IsNot Nothing
                    current = current.Parent
                End While
                Return current
            End Get
        End Property
    End Class
End Namespace
