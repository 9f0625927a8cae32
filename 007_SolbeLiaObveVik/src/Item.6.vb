' Represents an item built either from a mode alone, from a row, or from another item, holding its
' definition, id, counts, position, level, rows and an item cache. Every constructor registers the
' item with its mode, creates an item cache and subscribes NotifyOnNext to that cache and to other
' feeds. NotifyOnNext passes each feed to the base source and relays cache value changes to the
' document references. Variables are looked up through the base source and then the internal row,
' and new ones are built by CreateVariable from the definition's assignment sections. Dispose
' releases the item cache and every collected subscription.
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
    Partial Public Class Item
        Inherits VariableSource
        Implements IItem
        ''' <summary>
        ''' Creates an item with no row, so _row and _internalRow stay Nothing and BomRow, Level,
        ''' DocumentType and UnitOfMeasure fall back to their empty values; its cache is created
        ''' without a parent cache.
        ''' </summary>
        Public Sub New(definition As TableItemDefinitionSection, id As String, mode As DocumentManagerMode)
            MyBase.New(mode)
            _definition = definition
            _id = id
            ' Each subscription is stored in _subscriptions so that Dispose can detach it.
            _subscriptions.Add(mode.Application.GlobalCache.Subscribe(AddressOf NotifyOnNext))
            _itemCache = New Cache
            _subscriptions.Add(_itemCache.Subscribe(AddressOf NotifyOnNext))
            _documentReferences = mode.DocumentReferences
            mode.AddItem(Me)
            _mode = mode
        End Sub
        ''' <summary>
        ''' Builds an item from a row; Count is copied from the row once and later row changes do
        ''' not update it.
        ''' </summary>
        Public Sub New(definition As TableItemDefinitionSection, id As String, row As BomRow, clearClassificationsByDefault As Boolean)
            MyBase.New(row.Mode)
            _count = row.Count
            _definition = definition
            _id = id

            _subscriptions.Add(row.GlobalCache.Subscribe(AddressOf NotifyOnNext))
            ' The item cache is created from the referenced configuration's cache, this item and
            ' its id, so cache lookups are tied to that configuration.
            _itemCache = New Cache(row.ReferencedConfiguration.Cache, Me, _id)
            _subscriptions.Add(_itemCache.Subscribe(AddressOf NotifyOnNext))

            _documentReferences = row.ReferencedDocument.DocumentReferences
            _mode = row.Mode
            row.Mode.AddItem(Me)

            ' The public BomRow is set only when the definition is absent or does not represent an
            ' item, while _internalRow is kept in every case; the interface BomRow, DocumentType,
            ' UnitOfMeasure and the variable fallback therefore still reach the row when BomRow is
            ' Nothing.
            If definition Is Nothing OrElse Not (definition.RepresentsItem) Then
                _row = row
            End If
            _internalRow = row
            ' The row subscription routes row feeds through NotifyOnNext, like the cache feeds
            ' above.
            _subscriptions.Add(row.Subscribe(AddressOf NotifyOnNext))

        End Sub

        ''' <summary>
        ''' Copies id, rows and mode from the given item instead of taking its own; ItemReference
        ''' passes its referenced item here, so a reference carries that item's id and therefore
        ''' compares equal to it.
        ''' </summary>
        Protected Sub New(definition As TableItemDefinitionSectionBase, parent As Item)
            MyBase.New(parent.Mode)
            _definition = definition
            _id = parent.Id
            _row = parent.BomRow
            _internalRow = parent._internalRow
            _mode = parent._mode

            ' The global cache subscription is made only when the source item exposes a public
            ' row; an item whose definition represents an item has none, so nothing is subscribed
            ' here for it.
            If _row IsNot Nothing Then
                _documentReferences = _row.ReferencedDocument.DocumentReferences
                _subscriptions.Add(_row.GlobalCache.Subscribe(AddressOf NotifyOnNext))
            End If

            _mode.AddItem(Me)

            ' The source item's document references are what this item keeps, whether or not a row
            ' was found above.
            _documentReferences = parent._documentReferences


            'NOTE: item cache
            _itemCache = New Cache(parent.ItemCache, Me, _id)
            _subscriptions.Add(_itemCache.Subscribe(AddressOf NotifyOnNext))
        End Sub
        Friend ReadOnly Property Definition As TableItemDefinitionSectionBase
            Get
                Return _definition
            End Get
        End Property
        Protected Overridable ReadOnly Property IItem_Definition As IItemDefinition Implements IItem.Definition
            Get
                Return _definition
            End Get
        End Property

        ''' <summary>
        ''' Without a public row this returns the default SelectionType value.
        ''' </summary>
        Public ReadOnly Property SelectionType As SelectionType
            Get
                If BomRow Is Nothing Then
                    Return Nothing

                End If
                Return BomRow.ReferencedConfiguration.SelectionType
            End Get
        End Property

        Public ReadOnly Property RepresentsItem As Boolean
            Get
                ' With no definition an item represents an item only when it has no public row; a
                ' definition that is not a TableItemDefinitionSection, such as another
                ' TableItemDefinitionSectionBase type, always yields False.
                If _definition Is Nothing Then
                    Return BomRow Is Nothing

                End If
                Dim tableItemDefinitionSection As TableItemDefinitionSection = TryCast(_definition, TableItemDefinitionSection)
                If tableItemDefinitionSection IsNot Nothing Then
                    Return tableItemDefinitionSection.RepresentsItem
                End If

                Return False

            End Get
        End Property
        Protected Overrides ReadOnly Property ISelection_Parent As Interfaces.Cad.ISelection
            Get
                Return Parent
            End Get
        End Property

        Public Overrides ReadOnly Property DocumentType As Interfaces.Cad.DocumentType
            Get
                If _internalRow Is Nothing Then
                    Return Nothing
                End If
                Return _internalRow.DocumentType
            End Get
        End Property
        ''' <summary>
        ''' The item itself serves as its variables dictionary through the VariableSource base.
        ''' </summary>
        Private ReadOnly Property IItem_Variables As IDictionary Implements IItem.Variables
            Get
                Return Me
            End Get
        End Property

        Public Property Count As Integer
            Get
                Return _count
            End Get
            Set(value As Integer)
                _count = value
            End Set
        End Property
        ''' <summary>
        ''' Overridable so that ItemReference can redirect totals to the item it references.
        ''' </summary>
        Public Overridable Property TotalCount As Integer
            Get
                Return _totalCount
            End Get
            Set(value As Integer)
                _totalCount = value
            End Set
        End Property
        Public Property Quantity As Double
            Get
                Return _quantity
            End Get
            Set(value As Double)
                _quantity = value
            End Set
        End Property

        Public ReadOnly Property UnitOfMeasure As Nullable(Of Double)
            Get
                If _internalRow Is Nothing Then
                    Return Nothing
                End If

                Return _internalRow.UnitOfMeasure
            End Get
        End Property

        Public Property TotalQuantity As Double
            Get
                Return _totalQuantity
            End Get
            Set(value As Double)
                _totalQuantity = value
            End Set
        End Property
        Public Property Position As Integer
            Get
                Return _position
            End Get
            Set(value As Integer)
                _position = value
            End Set
        End Property

        Private ReadOnly Property IItem_Position As Integer Implements IItem.Position
            Get
                Return _position
            End Get
        End Property

        Public Overrides Property ValueSource As VariableValueSource
            Get
                Return _variableValueSource
            End Get
            Set(value As VariableValueSource)
                _variableValueSource = value
            End Set
        End Property

        Public ReadOnly Property Id As String Implements IItem.Id
            Get
                Return _id
            End Get
        End Property

        Public ReadOnly Property References As Dictionary(Of String, ItemReference)
            Get
                Return _references
            End Get
        End Property

        ''' <summary>
        ''' The projection is lazy, so enumerating it later reflects references added to _references
        ''' after the property was read.
        ''' </summary>
        Public ReadOnly Property ChildItems As IEnumerable(Of IItem) Implements IItem.ChildItems
            Get
                Return _references.Values.[Select](Function(r) r.ReferencedItem)
            End Get
        End Property

        Public ReadOnly Property BomRow As BomRow
            Get
                Return _row
            End Get
        End Property

        Friend ReadOnly Property InternalBomRow As BomRow
            Get
                Return _internalRow
            End Get
        End Property
        ''' <summary>
        ''' The interface returns the internal row, not BomRow, so callers of IItem see the row even
        ''' when the public one was withheld.
        ''' </summary>
        Private ReadOnly Property IItem_BomRow As IBomRow Implements IItem.BomRow
            Get
                Return _internalRow
            End Get
        End Property

        Public ReadOnly Property Level As Integer
            Get
                ' For example, a row at level 2 with LevelOffset 1 gives 3; without a public row
                ' the result is 0 whatever the offset.
                If BomRow Is Nothing Then
                    Return 0

                End If
                Return BomRow.Level + _levelOffset
            End Get
        End Property
        Public Property LevelOffset As Integer
            Get
                Return _levelOffset
            End Get
            Set(value As Integer)
                _levelOffset = value
            End Set
        End Property

        Public ReadOnly Property ItemCache As Cache
            Get
                Return _itemCache
            End Get
        End Property

        ''' <summary>
        ''' Returns the item's own cache here; ItemReference overrides it to return the cache of the
        ''' item at the end of its reference chain.
        ''' </summary>
        Public Overridable ReadOnly Property ReferencedItemCache As Cache
            Get
                Return _itemCache
            End Get
        End Property
        Private ReadOnly Property IItem_Document As IDocument Implements IItem.Document
            Get
                If _internalRow Is Nothing Then
                    Return Nothing
                End If
                Return _internalRow.ReferencedDocument
            End Get
        End Property

        Private ReadOnly Property IItem_Parent As IItem Implements IItem.Parent
            Get
                Return Parent
            End Get
        End Property

        Public Overrides ReadOnly Property AllCacheItems As IEnumerable(Of CacheItem)
            Get
                ' Items are gathered in order: document cache, configuration cache, then the
                ' item's own cache. The result must stay a List because
                ' ItemReference.AllCacheItems casts it back to List and appends to it.
                Dim cacheItems As New List(Of CacheItem)
                If BomRow IsNot Nothing Then
                    cacheItems.AddRange(BomRow.ReferencedDocument.Cache.Items)
                    cacheItems.AddRange(BomRow.ReferencedConfiguration.Cache.Items)
                End If
                cacheItems.AddRange(Me.ItemCache.Items)
                Return cacheItems
            End Get
        End Property
        Protected Overridable ReadOnly Property AssignmentDefinitions As IEnumerable(Of AssignVariableValueSection)
            Get
                If _definition Is Nothing Then
                    ' No definition means an empty sequence, so CreateVariable falls through to a
                    ' plain ItemVariableProxy.
                    Return New AssignVariableValueSection(-1) {}
                Else
                    Return _definition.CachedAssignmentDefinitions

                End If
            End Get
        End Property

        Default Public Overrides ReadOnly Property Variable(variableRef As String) As VariableProxy
            Get
                ' Variables known to the base source win; the internal row is asked only when the
                ' base returns Nothing and a row exists.
                Dim proxy As VariableProxy = MyBase.Variable(variableRef)
                If proxy Is Nothing AndAlso _internalRow IsNot Nothing Then
                    proxy = _internalRow.Variable(variableRef)

                End If
                Return proxy
            End Get
        End Property

        ''' <summary>
        ''' Only the first assignment whose variable id matches is used. Its kind is chosen in
        ''' order: a lookup table gives LookupVariableProxy, a non-empty expression gives
        ''' ExpressionVariableProxy, no source variable gives ItemVariableProxy, and otherwise
        ''' WriteToSourceVariable chooses between the writable and the read-only assignment proxy.
        ''' </summary>
        Protected Overrides Function CreateVariable(definition As VariableSection) As VariableProxy
            For Each assignment As AssignVariableValueSection In AssignmentDefinitions
                If assignment.Variable.Id = definition.Id Then
                    If assignment.LookupTable Is Nothing Then
                        If String.IsNullOrEmpty(assignment.Expression) Then
                            If assignment.SourceVariable Is Nothing Then
                                Return New ItemVariableProxy(Me, definition)
                            End If
                            If assignment.WriteToSourceVariable Then
                                Return New AssignmentVariableProxy(Me, assignment, _internalRow)
                            End If
                            Return New ReadonlyAssignmentVariableProxy(Me, assignment, _internalRow)
                        End If
                        Return New ExpressionVariableProxy(Me, assignment, _internalRow)
                    End If
                    Return New LookupVariableProxy(Me, assignment, _internalRow)
                End If
            Next
            ' With no matching assignment the variable is a plain item variable.
            Return New ItemVariableProxy(Me, definition)
        End Function

        Public Overrides Function Subscribe(observer As IObserver(Of FeedBase)) As IDisposable
            Return MyBase.Subscribe(observer)
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            ' The base is disposed first, then the item cache is disposed and cleared so a second
            ' call skips it, and the subscriptions list is emptied after detaching each entry.
            MyBase.Dispose(disposing)
            If _itemCache IsNot Nothing Then
                _itemCache.Dispose()
                _itemCache = Nothing
            End If

            For Each disposable As IDisposable In _subscriptions
                disposable.Dispose()
            Next

            Me._subscriptions.Clear()
        End Sub

        ''' <summary>
        ''' Every feed reaches the base observers; only cache value changes are also reported to the
        ''' document references, with this item as the source.
        ''' </summary>
        Protected Overrides Sub NotifyOnNext(value As FeedBase)
            MyBase.NotifyOnNext(value)
            Dim cacheItemValueChangedFeed As CacheItemValueChangedFeed = TryCast(value, CacheItemValueChangedFeed)
            If cacheItemValueChangedFeed IsNot Nothing Then
                _documentReferences.NotifyCacheItemChanged(Me, cacheItemValueChangedFeed)
            End If

        End Sub
        Public Overrides Function ToString() As String
            ' For an ItemReference with id "A" this gives "ItemReference A".
            Return String.Concat(Me.[GetType]().Name, " ", _id)
        End Function

        Protected Overrides ReadOnly Property ISelection_FullPath As String
            Get
                If BomRow Is Nothing Then
                    Return String.Empty

                End If
                Return BomRow.FullPath
            End Get
        End Property
        Public Overrides ReadOnly Property ReferencedDocument As DocumentReference
            Get
                If BomRow Is Nothing Then
                    Return Nothing

                End If
                Return BomRow.ReferencedDocument
            End Get
        End Property

        ''' <summary>
        ''' Without a public row the item is classified as a calculated BOM entry.
        ''' </summary>
        Protected Overrides Function ResolveStaticClassificationBitmask() As Interfaces.Cad.ClassificationBitmask
            If BomRow IsNot Nothing Then
                Return BomRow.Classification
            Else
                Return ClassificationBitmask.CalculatedBom
            End If
        End Function

        Public Overrides ReadOnly Property ReferencedConfiguration As DocumentReference
            Get
                If BomRow Is Nothing Then
                    Return Nothing
                End If
                Return BomRow.ReferencedConfiguration
            End Get
        End Property
        ''' <summary>
        ''' A plain item is its own root; ItemReference overrides this to walk its parents.
        ''' </summary>
        Public Overridable ReadOnly Property Root As Item
            Get
                Return Me

            End Get
        End Property
        ''' <summary>
        ''' A plain item has no parent, so only ItemReference instances form a chain.
        ''' </summary>
        Public Overridable ReadOnly Property Parent As Item
            Get

                Return Nothing

            End Get
        End Property

        Public ReadOnly Property DefinitionName As String
            Get
                ' An ItemReference without its own definition reports its referenced item's
                ' definition name; any other item without one reports an empty string.
                If _definition Is Nothing Then
                    If TypeOf Me Is ItemReference Then
                        Return DirectCast(Me, ItemReference).ReferencedItem.DefinitionName
                    End If
                    Return String.Empty

                Else
                    Return _definition.Name
                End If

            End Get
        End Property

        ''' <summary>
        ''' The walk starts at the parent, so an item is never its own descendant; it compares by
        ''' reference, not by id, and a plain Item with no parent always returns False.
        ''' </summary>
        Public Function IsDescendantOf(item As Item) As Boolean
            Dim current As Item = Me

            While current IsNot Nothing
                current = current.Parent
                If current Is item Then
                    Return True
                End If
            End While

            Return False
        End Function

        ''' <summary>
        ''' An ItemReference is compared through its referenced item, and the search then recurses
        ''' into every reference held in this item's own References, returning True on the first
        ''' match.
        ''' </summary>
        Public Function IsParentOf(item As Item) As Boolean
            Dim test As Item = Me
            Dim current As Item = Me
            If TypeOf Me Is ItemReference Then
                current = DirectCast(test, ItemReference).ReferencedItem
            End If
            If current Is item Then
                Return True
            End If
            For Each child As ItemReference In References.Values
                If child.IsParentOf(item) Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Equality uses only the id, so a reference and the item it references, which share an id,
        ''' are equal.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then
                Return False
            ElseIf TypeOf obj Is Item Then
                Return _id.Equals(DirectCast(obj, Item)._id)

            Else
                Return False

            End If
        End Function
        ''' <summary>
        ''' Hashes the id so the hash stays consistent with Equals.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return _id.GetHashCode()

        End Function


    End Class

End Namespace
