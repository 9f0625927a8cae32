' Represents a node of an item tree built over BOM rows. Each item holds its definition, an
' optional BOM row, counts and quantities, child references keyed by string, and a cache.
' Variables are created per definition by choosing a proxy type from the matching assignment, and
' variable lookups fall back to the BOM row's variables when the item itself has none. Many
' members first check whether the instance is an ItemReference and then read or write the
' referenced item, so references share counts, totals and auxiliary state with their target.
' Count, quantity, total and position setters raise change notifications only when the value
' actually changes.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Reactive.Linq
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library
Imports SolbeLia.Library.Diagnostics

Namespace SolbeLia.ObveVik
    Partial Public Class Item
        Inherits VariableSource
        Implements SolbeLia.ObveVik.Activities.Api.IItem

        ''' <summary>
        ''' Returns Nothing when the item has no internal BOM row; otherwise it returns that row's
        ''' initial variable values.
        ''' </summary>
        Private Shared Function GetInitialVars(item As Item) As IDictionary(Of String, Object)
            If item.InternalBomRow Is Nothing Then
                Return Nothing
            Else
                Return item.InternalBomRow.InitialVariableValues
            End If
        End Function

#Region " Fields "
        Private _selectionInfo As ISelectionInfo
        Private _definition As TableItemDefinitionSectionBase
        Private _selectionType As SelectionType
        Private _count As Integer
        Private _totalCount As Integer
        Private _multipliedTotalCount As Integer
        Private _quantityPerItem As Double
        Private _totalQuantity As Double
        Private _position As Integer

        Private _variableValueSource As VariableValueSource

        Private _id As String
        Private _isDummy As Boolean
        ''' <summary>
        ''' Child references by key. ChildItems and IsParentOf walk this dictionary, resolving each
        ''' reference to the item it points to.
        ''' </summary>
        Private _references As ConcurrentDictionary(Of String, ItemReference)
        ''' <summary>
        ''' Every entry is disposed and the list is cleared in Dispose, which enumerates it without
        ''' a null check, so it must exist by then.
        ''' </summary>
        Private _subscriptions As List(Of IDisposable)

        ''' <summary>
        ''' Exposed as BomRow and may be Nothing. Several members read _internalRow instead, either
        ''' directly or through the overridable InternalBomRow.
        ''' </summary>
        Private _row As BomRow
        Private _index As Integer
        ''' <summary>
        ''' Added to the BOM row's level in Level.
        ''' </summary>
        Private _levelOffset As Integer
        Private _isAuxiliary As Boolean

        Private _itemCache As Cache
        Private _internalRow As BomRow
        ''' <summary>
        ''' Per-variable cache of table validations, filled lazily by GetValidationTypes.
        ''' </summary>
        Private _cahcedValidations As Dictionary(Of String, IEnumerable(Of VariableValidationType))

        Private _parent As Item
        ''' <summary>
        ''' Guards reads and writes of _count in Count.
        ''' </summary>
        Private _countLock As Object


#End Region
        Friend ReadOnly Property Definition As TableItemDefinitionSectionBase
            Get
                Return Me._definition
            End Get
        End Property

        ''' <summary>
        ''' Determines if the current item represents the <see cref="SelectionType.Document"/>
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property IsRoot As Boolean
            Get
                ' Dereferences InternalBomRow, so an internal row must be set. PromoteChildren has
                ' the same requirement.
                Return Me.InternalBomRow.IsRoot
            End Get
        End Property

        Protected Overridable ReadOnly Property IItem_Definition As IItemDefinition Implements IItem.Definition
            Get
                Return Me._definition
            End Get
        End Property


#Region " IItemInstance "

        Public ReadOnly Property SelectionType As SelectionType
            Get
                Return Me._selectionType
            End Get
        End Property

        Public ReadOnly Property RepresentsItem As Boolean
            Get
                ' Without a definition, the item represents an item only when it has no BOM row. A
                ' definition that is not a TableItemDefinitionSection never does, and a table
                ' definition decides through its own flag.
                If Me._definition Is Nothing Then
                    If Me.BomRow Is Nothing Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Dim tableItemDef = TryCast(Me._definition, TableItemDefinitionSection)
                    If tableItemDef Is Nothing Then
                        Return False
                    Else
                        Return tableItemDef.RepresentsItem
                    End If
                End If
            End Get
        End Property

        Public ReadOnly Property PromoteChildren As Boolean
            Get
                Return Me.InternalBomRow.ComponentDisplayState = ComponentDisplayState.Promote
            End Get
        End Property

        Public Overridable Property IsDummy As Boolean
            Get
                Return Me._isDummy
            End Get
            Set(value As Boolean)
                Me._isDummy = value
            End Set
        End Property

        Public Property IsAuxiliary As Boolean
            Get
                ' For a reference, the getter always defers to the referenced item. The setter
                ' writes both the target and the local field.
                If TypeOf Me Is ItemReference Then
                    Return DirectCast(Me, ItemReference).ReferencedItem.IsAuxiliary
                Else
                    Return Me._isAuxiliary
                End If
            End Get
            Set(value As Boolean)
                If TypeOf Me Is ItemReference Then
                    DirectCast(Me, ItemReference).ReferencedItem.IsAuxiliary = value
                End If
                Me._isAuxiliary = value
            End Set
        End Property

#End Region


        Protected Overrides ReadOnly Property ISelection_Parent As ISelection
            Get
                Return Me.Parent
            End Get
        End Property

        ''' <summary>
        ''' Reads _internalRow directly, so it requires an internal row to be set.
        ''' </summary>
        Public Overrides ReadOnly Property DocumentType As DocumentType
            Get
                Return Me._internalRow.DocumentType
            End Get
        End Property


        Private ReadOnly Property IItem_Variables As IDictionary Implements IItem.Variables
            Get
                ' The item itself is exposed as the variables dictionary.
                Return Me
            End Get
        End Property


        Public Property Count As Integer
            Get
                SyncLock Me._countLock
                    Return Me._count
                End SyncLock
            End Get
            Set(value As Integer)
                ' The comparison happens outside the lock and only the write is locked. Quantity
                ' is also notified because it is derived from the count.
                If Me._count <> value Then
                    SyncLock Me._countLock
                        Me._count = value
                    End SyncLock
                    Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.Count)))
                    Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.Quantity)))
                End If
            End Set
        End Property

        Private ReadOnly Property IItem_Count As Integer
            Get
                Return Me.Count
            End Get
        End Property

        Public ReadOnly Property Quantity As Double
            Get
                ' Multiplies the count by QuantityPerItem. For example, a count of 3 with 2.5 per
                ' item gives 7.5. For a reference, the per-item value may come from its target.
                Return Me._count * Me.QuantityPerItem
            End Get
        End Property

        Public Overridable ReadOnly Property Index As Integer
            Get
                Return Me._index
            End Get
        End Property

        ''' <summary>
        ''' Sets the index without raising any change notification, unlike Position.
        ''' </summary>
        Friend Sub SetIndex(newIndex As Integer)
            Me._index = newIndex
        End Sub

        ''' <summary>
        ''' Gets or sets the total count which represents the total occurrence of this item from the root item.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Property TotalCount As Integer
            Get
                ' For a reference, both the read and the write go to the referenced item. The
                ' notification is raised on the reference, while the target's own setter raises
                ' its own.
                If TypeOf Me Is ItemReference Then
                    Return DirectCast(Me, ItemReference).ReferencedItem.TotalCount
                Else
                    Return Me._totalCount
                End If
            End Get
            Set(value As Integer)
                If TypeOf Me Is ItemReference Then
                    If DirectCast(Me, ItemReference).ReferencedItem.TotalCount <> value Then
                        DirectCast(Me, ItemReference).ReferencedItem.TotalCount = value
                        Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.TotalCount)))
                    End If
                Else
                    If Me._totalCount <> value Then
                        Me._totalCount = value
                        Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.TotalCount)))
                    End If
                End If

            End Set
        End Property

        Public Overridable Property MultipliedTotalCount As Integer
            Get
                ' Delegates to the referenced item in the same way as TotalCount.
                If TypeOf Me Is ItemReference Then
                    Return DirectCast(Me, ItemReference).ReferencedItem.MultipliedTotalCount
                Else
                    Return Me._multipliedTotalCount
                End If
            End Get
            Set(value As Integer)
                If TypeOf Me Is ItemReference Then
                    If DirectCast(Me, ItemReference).ReferencedItem.MultipliedTotalCount <> value Then
                        DirectCast(Me, ItemReference).ReferencedItem.MultipliedTotalCount = value
                        Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.MultipliedTotalCount)))
                    End If
                Else
                    If Me._multipliedTotalCount <> value Then
                        Me._multipliedTotalCount = value
                        Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.MultipliedTotalCount)))
                    End If
                End If
            End Set
        End Property

        Private ReadOnly Property IItem_TotalCount As Integer
            Get
                Return Me.TotalCount
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the number of times this item repeats.
        ''' </summary>
        Public Property QuantityPerItem As Double
            Get
                If TypeOf Me Is ItemReference Then
                    ' A reference with no local per-item quantity (0) inherits its target's value.
                    ' For example, local 0 with target 4 gives 4, and local 2 gives 2 whatever the
                    ' target holds.
                    If Me._quantityPerItem = 0 Then
                        Return DirectCast(Me, ItemReference).ReferencedItem.QuantityPerItem
                    Else
                        Return Me._quantityPerItem
                    End If
                Else
                    Return Me._quantityPerItem
                End If
            End Get
            Set(value As Double)
                If 0 And TypeOf Me Is ItemReference Then
                    If Me._quantityPerItem = value Then

                    End If
                    If DirectCast(Me, ItemReference).ReferencedItem.QuantityPerItem <> value Then
                        DirectCast(Me, ItemReference).ReferencedItem.QuantityPerItem = value
                        Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.QuantityPerItem)))
                        Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.Quantity)))
                    End If
                Else
                    ' Both QuantityPerItem and the derived Quantity are notified, and only when
                    ' the stored value changes.
                    If Me._quantityPerItem <> value Then
                        Me._quantityPerItem = value
                        Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.QuantityPerItem)))
                        Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.Quantity)))
                    End If
                End If
            End Set
        End Property

        Public ReadOnly Property UnitOfMeasure As Double? Implements IItem.UnitOfMeasure
            Get
                ' Returns null when there is no internal row; otherwise it returns the row's BOM
                ' quantity.
                If Me._internalRow Is Nothing Then
                    Return Nothing
                Else
                    Return Me._internalRow.BomQuantity
                End If
            End Get
        End Property

        Public Property TotalQuantity As Double
            Get
                ' For references, reads and writes go to the referenced item, as with TotalCount.
                If TypeOf Me Is ItemReference Then
                    Return DirectCast(Me, ItemReference).ReferencedItem.TotalQuantity
                Else
                    Return Me._totalQuantity
                End If
            End Get
            Set(value As Double)

                If TypeOf Me Is ItemReference Then
                    If DirectCast(Me, ItemReference).ReferencedItem.TotalQuantity <> value Then
                        DirectCast(Me, ItemReference).ReferencedItem.TotalQuantity = value
                        Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.TotalQuantity)))
                    End If
                Else
                    If Me._totalQuantity <> value Then
                        Me._totalQuantity = value
                        Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.TotalQuantity)))
                    End If
                End If
            End Set
        End Property

        Private ReadOnly Property IItem_TotalQuantity As Double
            Get
                Return Me.TotalQuantity
            End Get
        End Property

        Public Property Position As Integer
            Get
                Return Me._position
            End Get
            Set(value As Integer)
                ' Raises a notification only when the position changes. The interface member reads
                ' the same field.
                If Me._position <> value Then
                    Me._position = value
                    Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.Position)))
                End If
            End Set
        End Property

        Private ReadOnly Property IItem_Position As Integer Implements IItem.Position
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

        Public ReadOnly Property Id As String Implements IItem.Id
            Get
                Return Me._id
            End Get
        End Property

        Public ReadOnly Property References As ConcurrentDictionary(Of String, ItemReference)
            Get
                Return Me._references
            End Get
        End Property

        Public Overridable ReadOnly Property ChildItems As IEnumerable(Of IItem) Implements IItem.ChildItems
            Get
                ' Each reference is resolved to the item it points to, so callers see target items
                ' rather than reference wrappers.
                Return Me._references.Values.Select(Function(r) r.ReferencedItem)
            End Get
        End Property


        ''' <summary>
        ''' Bom row linked with the item where appropriate.
        ''' </summary>
        ''' <remarks>If the item this Me object refers to represents a document instance (ie, an instance of document AA/BB#1)
        ''' row will be null. If the item represents a bom row (ie a component in a bom), row will point to an instance.</remarks>
        Public ReadOnly Property BomRow As BomRow
            Get
                Return Me._row
            End Get
        End Property

#Region " IItem "


        Friend Overridable ReadOnly Property InternalBomRow As BomRow
            Get
                Return Me._internalRow
            End Get
        End Property

        ''' <summary>
        ''' The interface exposes the internal row, not the public BomRow. The two can differ, since
        ''' BomRow reads _row.
        ''' </summary>
        Private ReadOnly Property IItem_BomRow As Activities.Api.IBomRow Implements IItem.BomRow
            Get
                Return Me._internalRow
            End Get
        End Property


        Public ReadOnly Property Level As Integer Implements IItem.Level
            Get
                ' Items without a BOM row sit at level 0 and ignore the offset. Otherwise a row
                ' level of 2 with an offset of 1 gives 3.
                If Me.BomRow Is Nothing Then
                    Return 0
                Else
                    Return Me.BomRow.Level + Me._levelOffset
                End If
            End Get
        End Property

        Public Property LevelOffset As Integer Implements IItem.LevelOffset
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


        ''' <summary>
        ''' Overridable; the base returns the same cache as ItemCache.
        ''' </summary>
        Public Overridable ReadOnly Property ReferencedItemCache As Cache
            Get
                Return Me._itemCache
            End Get
        End Property

#End Region


        Private ReadOnly Property IItem_Document As Activities.Api.IDocument Implements IItem.Document
            Get
                ' Dereferences _internalRow, so an internal row must be set.
                Return Me._internalRow.ReferencedDocument
            End Get
        End Property

        Private ReadOnly Property IItem_Parent As IItem Implements IItem.Parent
            Get
                Return Me.Parent
            End Get
        End Property

        Public Overrides ReadOnly Property AllCacheItems As IEnumerable(Of CacheItem)
            Get
                ' Union removes duplicates while combining this item's cache with the BOM row's
                ' document, configuration and all-configurations caches. Without a BOM row, only
                ' the item cache is returned. ItemCache is Nothing after Dispose.
                Dim items = Me.ItemCache.Items
                If Not Me.BomRow Is Nothing Then
                    items = items.Union(Me.BomRow.ReferencedDocument.Cache.Items)
                    items = items.Union(Me.BomRow.ReferencedConfiguration.Cache.Items)
                    items = items.Union(Me.BomRow.AllConfigurationsCaches.SelectMany(Function(c) c.Items))
                End If
                Return items
            End Get
        End Property


        Protected Overridable ReadOnly Property AssignmentDefinitions As IEnumerable(Of AssignVariableValueSection)
            Get
                ' No definition means no assignments, so CreateVariable falls back to
                ' ItemVariableProxy.
                If Me._definition Is Nothing Then
                    Return {}
                Else
                    Return Me._definition.CachedAssignmentDefinitions
                End If
            End Get
        End Property


        Default Public Overrides ReadOnly Property Variable(variableRef As String) As VariableProxy
            Get
                ' The base lookup is tried first. The internal row's variable is used only when
                ' the base finds nothing and an internal row exists.
                Dim result = MyBase.Variable(variableRef)
                If result Is Nothing AndAlso Not Me._internalRow Is Nothing Then
                    'if we got down to the bom row just return the bomrow variable
                    result = Me._internalRow.Variable(variableRef)
                End If
                Return result
            End Get
        End Property

        Protected Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)
        End Sub


        Protected Overrides Function CreateVariable(definition As VariableSection, initialValue As String) As VariableProxy
            Dim bomrow = Me.InternalBomRow
            ' The first assignment whose variable id matches decides the proxy type, in this
            ' priority order: a lookup table gives LookupVariableProxy; a non-empty expression
            ' gives ExpressionVariableProxy; a source variable gives a writable or read-only
            ' assignment proxy depending on WriteToSourceVariable. An assignment with none of
            ' these gives a plain item proxy. With no matching assignment, the plain item proxy is
            ' used too.
            For Each assignment In Me.AssignmentDefinitions
                If assignment.Variable.Id = definition.Id Then
                    If assignment.LookupTable Is Nothing Then
                        If String.IsNullOrEmpty(assignment.Expression) Then
                            If assignment.SourceVariable Is Nothing Then
                                Return New ItemVariableProxy(Me, definition, initialValue)
                            Else
                                If assignment.WriteToSourceVariable Then
                                    Return New AssignmentVariableProxy(Me, assignment, bomrow, initialValue)
                                Else
                                    Return New ReadonlyAssignmentVariableProxy(Me, assignment, bomrow, initialValue)
                                End If
                            End If
                        Else
                            Return New ExpressionVariableProxy(Me, assignment, bomrow, initialValue)
                        End If
                    Else
                        Return New LookupVariableProxy(Me, assignment, bomrow, initialValue)
                    End If
                End If
            Next

            Return New ItemVariableProxy(Me, definition, initialValue)
        End Function

        Friend Overrides Function GetValidationTypes(variableRef As String) As IEnumerable(Of VariableValidationType)
            Dim standardValidations = MyBase.GetValidationTypes(variableRef)

            Dim tableValidations As IEnumerable(Of VariableValidationType)
            ' Cached table validations are reused per variable reference, so the item table is
            ' searched at most once per reference.
            If Me._cahcedValidations.ContainsKey(variableRef) Then
                tableValidations = Me._cahcedValidations(variableRef)
            Else
                Dim definition = Me._definition
                ' A reference reads validations from its target's definition instead of its own.
                If TypeOf Me Is ItemReference Then
                    definition = DirectCast(Me, ItemReference).ReferencedItem._definition
                End If
                ' Without a definition, only the standard validations are returned and nothing is
                ' cached.
                If definition Is Nothing Then
                    Return standardValidations
                Else
                    ' Collects the types of validation sections in the definition's parent item
                    ' table whose variable id equals variableRef. The stored result is a deferred
                    ' LINQ query, so it is evaluated each time it is enumerated.
                    tableValidations = definition.FindParent(Of ItemTableSection)().Validations.FindChildren(Of VariableValidationSection)(Nothing).Where(Function(v) v.Variable IsNot Nothing AndAlso v.Variable.Id = variableRef).Select(Function(v) v.Type)
                    Me._cahcedValidations(variableRef) = tableValidations
                End If
            End If

            ' Union drops validation types that appear in both the standard and table sets.
            Return standardValidations.Union(tableValidations)
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            ' The base is disposed first, then the parent link, cache and subscriptions are
            ' released. The cache is set to Nothing so a repeated call skips it.
            MyBase.Dispose(disposing)
            Me._parent = Nothing

            If Not Me._itemCache Is Nothing Then
                Me._itemCache.Dispose()
                Me._itemCache = Nothing
            End If

            For Each subscription In Me._subscriptions
                subscription.Dispose()
            Next
            Me._subscriptions.Clear()
        End Sub

        Protected Overrides Sub NotifyOnNext(value As FeedBase)
            MyBase.NotifyOnNext(value)
            Dim cacheItemChangedFeed = TryCast(value, CacheItemValueChangedFeed)
            If Not cacheItemChangedFeed Is Nothing Then
                ' Only cache item value changes are forwarded, with this item passed as the
                ' source.
                Me._documentReferences.NotifyCacheItemChanged(Me, cacheItemChangedFeed)
            End If
        End Sub

        Public Overrides Function ToString() As String
            ' For example, an Item whose id is "42" gives "Item 42".
            Return String.Concat(Me.GetType().Name, " ", Me._id)
        End Function

        Protected Overrides ReadOnly Property ISelection_FullPath As String
            Get
                ' Items without an internal row report an empty full path, and an empty name as
                ' well.
                If Me.InternalBomRow Is Nothing Then
                    Return String.Empty
                Else
                    Return Me.InternalBomRow.FullPath
                End If
            End Get
        End Property

        Protected Overrides ReadOnly Property ISelection_Name As String
            Get
                If Me.InternalBomRow Is Nothing Then
                    Return String.Empty
                Else
                    Return DirectCast(Me.InternalBomRow, ISelection).Name
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property ReferencedDocument As DocumentReference
            Get
                ' Document and configuration references come from the public BOM row and are
                ' Nothing without one.
                If Me.BomRow Is Nothing Then
                    Return Nothing
                Else
                    Return Me.BomRow.ReferencedDocument
                End If
            End Get
        End Property

        ''' <summary>
        ''' An item without a bom row is classified as an item only.
        ''' </summary>
        Protected Overrides Function ResolveStaticClassificationBitmask() As ClassificationBitmask
            If Me.BomRow Is Nothing Then
                Return Interfaces.Cad.ClassificationBitmask.Item
            Else
                Return Me.BomRow.ClassificationBitmask
            End If
        End Function

        Public Overrides ReadOnly Property ReferencedConfiguration As DocumentReference
            Get
                If Me.BomRow Is Nothing Then
                    Return Nothing
                Else
                    Return Me.BomRow.ReferencedConfiguration
                End If
            End Get
        End Property

        Public Overridable ReadOnly Property Root As Item
            Get
                ' The base item is its own root. Root, SelectionInfo and Parent are overridable.
                Return Me
            End Get
        End Property

        Public Overridable ReadOnly Property SelectionInfo As ISelectionInfo
            Get
                Return Me._selectionInfo
            End Get
        End Property

        Public Overridable ReadOnly Property Parent As Item
            Get
                Return Me._parent
            End Get
        End Property


        Public ReadOnly Property DefinitionName As String
            Get
                ' A reference without its own definition takes its target's name. Otherwise a
                ' missing definition gives an empty string.
                If Me._definition Is Nothing Then
                    If TypeOf Me Is ItemReference Then
                        Return DirectCast(Me, ItemReference).ReferencedItem.DefinitionName
                    Else
                        Return String.Empty
                    End If
                Else
                    Return Me._definition.Name
                End If
            End Get
        End Property

        Public ReadOnly Property IsUsingCustomParentId As Boolean
            Get
                ' This flag and the two below require a TableItemDefinitionSection and are False
                ' for any other or missing definition. A custom id counts as used when its
                ' expression is non-empty.
                Dim definition = TryCast(Me.Definition, TableItemDefinitionSection)
                If definition Is Nothing Then
                    Return False
                Else
                    Return Not String.IsNullOrEmpty(definition.ParentIdExpression)
                End If
            End Get
        End Property

        Public ReadOnly Property IsUsingCustomId As Boolean
            Get
                Dim definition = TryCast(Me.Definition, TableItemDefinitionSection)
                If definition Is Nothing Then
                    Return False
                Else
                    Return Not String.IsNullOrEmpty(definition.ItemIdExpression)
                End If
            End Get
        End Property

        Public ReadOnly Property IsImplicitChild As Boolean
            Get
                Dim definition = TryCast(Me.Definition, TableItemDefinitionSection)
                If definition Is Nothing Then
                    Return False
                Else
                    Return definition.TreatAsChildItem
                End If
            End Get
        End Property

        Public Function IsDescendantOf(item As Item) As Boolean
            ' The walk starts at the parent, so an item is not its own descendant. It climbs one
            ' parent at a time until the chain ends.
            Dim i = Me
            Do Until i Is Nothing
                i = i.Parent
                If i Is item Then
                    Return True
                End If
            Loop
            Return False
        End Function

        Public Function IsParentOf(item As Item) As Boolean
            ' A reference is compared by its target, and an item counts as parent of itself.
            ' Otherwise the search recurses depth-first through this item's references.
            Dim itemToTest = Me
            If TypeOf itemToTest Is ItemReference Then
                itemToTest = DirectCast(itemToTest, ItemReference).ReferencedItem
            End If
            If itemToTest Is item Then
                Return True
            Else
                For Each ref In Me.References.Values
                    If ref.IsParentOf(item) Then
                        Return True
                    End If
                Next
            End If

            Return False
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            ' Ids must match. When this item has selection info, the other item must also have
            ' selection info with the same name; without selection info on this side, only the ids
            ' are compared.
            If obj Is Nothing Then
                Return False
            Else
                If TypeOf obj Is Item Then
                    Dim other = DirectCast(obj, Item)
                    If Me._selectionInfo Is Nothing Then
                        Return Me._id.Equals(other._id)
                    Else
                        Return Me._id.Equals(other._id) AndAlso other._selectionInfo IsNot Nothing AndAlso Me._selectionInfo.Name.Equals(other._selectionInfo.Name)
                    End If
                Else
                    Return False
                End If
            End If
        End Function

        ''' <summary>
        ''' Uses the id hash alone, since equal items always share the same id.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            If Me._selectionInfo Is Nothing Then
                Return Me._id.GetHashCode
            Else
                Return Me._id.GetHashCode
            End If
        End Function


        Private Sub Item_VariableValueChanged(sender As Object, e As VariableValueChangedEventArgs)
            ' Revalidates only the variable that changed.
            Me.ValidateVariable(e.VariableRef)
        End Sub

        ''' <summary>
        ''' Gets all the potential child rows with respect to the item definition
        ''' </summary>
        ''' <param name="parentRow"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function GetPotentialChildRows(parentRow As BomRow) As IEnumerable(Of BomRow)
            ' Without a table definition all children qualify. A definition with no
            ' classification, or one marked as top-level auxiliary, yields none.
            Dim def = TryCast(Me.Definition, TableItemDefinitionSection)
            ' parentRow is dereferenced whenever children are returned, so it must not be Nothing
            ' in those cases.
            If def Is Nothing Then
                Return parentRow.Children
            ElseIf def.Classification Is Nothing Then
                Return {}
            Else
                If def.IsTopLevelAuxiliaryItem Then
                    Return {}
                Else
                    Return parentRow.Children
                End If
            End If
        End Function

    End Class

End Namespace
