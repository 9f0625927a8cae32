' Models one bill-of-materials entry built from a BOM row and an item definition, and a reference
' type that places an existing item under another parent. An item serves as its own variable
' dictionary: variable lookup tries the base source first, then the underlying row. CreateVariable
' picks a proxy kind from the definition's assignment rules, and validation types are merged from
' the enclosing item table. A reference hands counts, quantities, flags, variables and change
' events to the item it wraps. It subscribes to the feed of the first non-reference item at the
' end of its chain and uses that item's cache.
Imports System.ComponentModel
Imports System.Collections.Concurrent
Imports SolbeLia.ObveVik.Activities.Api


Namespace SolbeLia.ObveVik
Partial Public Class Item
    Inherits VariableSource
    Implements SolbeLia.ObveVik.Activities.Api.IItem

#Region "Fields"

    ''' <summary>
    ''' Returns Nothing when there is no internal row, so callers must handle a missing dictionary.
    ''' On a reference, the overridable InternalBomRow gives the row chosen at construction rather
    ''' than the base field.
    ''' </summary>
    Private Shared Function GetInitialVars(item As Item) As IDictionary(Of String, Object)
        If item.InternalBomRow Is Nothing Then
            Return Nothing
        End If
        Return item.InternalBomRow.InitialVariableValues
    End Function


#End Region

#Region "Properties"

    ''' <summary>
    ''' The definition for this item, as declared in the configured <see cref="ItemTableSection"/>.
    ''' </summary>
    ''' <value>The definition instance.</value>
    ''' <remarks></remarks>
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

    Public ReadOnly Property SelectionType As Interfaces.Cad.SelectionType Implements IItem.SelectionType
        Get
            Return _selectionType
        End Get
    End Property

    ''' <summary>
    ''' Gets a value indicating whether this instance represents an item on the BOM or only used as a 
    ''' variable scope.
    ''' </summary>
    ''' <value><c>True</c> if the referenced component itself is part of the final item, <c>False</c> otherwise even 
    ''' if the item as a whole is based on the last occurence of the document, in this case the component is represented
    ''' by the child root item.</value>
    ''' <remarks></remarks>
    Public ReadOnly Property RepresentsItem As Boolean Implements IItem.RepresentsItem
        Get
            ' Without a definition the result depends only on the row: no BomRow gives True and a
            ' BomRow gives False. A definition of any type other than TableItemDefinitionSection
            ' gives False.
            If Me.Definition Is Nothing Then
                Return Me.BomRow Is Nothing
            End If
            Dim d = TryCast(Me.Definition, TableItemDefinitionSection)
            If d Is Nothing Then
                Return False
            Else
                Return d.RepresentsItem
            End If
        End Get
    End Property

    Public ReadOnly Property PromoteChildren As Boolean Implements IItem.PromoteChildren
        Get
            ' InternalBomRow is dereferenced directly, so it must be set before this is read.
            Return Me.InternalBomRow.ComponentDisplayState = Interfaces.Cad.ComponentDisplayState.ShowSubcomponents
        End Get
    End Property

    Public Overridable Property IsDummy As Boolean Implements IItem.IsDummy
        Get
            Return _isDummy
        End Get
        Set(value As Boolean)
            _isDummy = value
        End Set
    End Property

    Public Property IsAuxiliary As Boolean Implements IItem.IsAuxiliary
        Get
            ' For a reference, reads go to the referenced item. Writes update both the referenced
            ' item and this instance's own field, which keeps the local copy in step. No change
            ' notification is raised either way.
            If TypeOf Me Is ItemReference Then
                Return DirectCast(Me, ItemReference).ReferencedItem.IsAuxiliary
            End If
            Return _isAuxiliary
        End Get
        Set(value As Boolean)
            If TypeOf Me Is ItemReference Then
                DirectCast(Me, ItemReference).ReferencedItem.IsAuxiliary = value
            End If
            _isAuxiliary = value
        End Set
    End Property

    Protected Overrides ReadOnly Property ISelection_Parent As Interfaces.Cad.ISelection
        Get
            Return Me.Parent
        End Get
    End Property

    ''' <summary>
    ''' Reads the base field directly rather than the overridable InternalBomRow.
    ''' </summary>
    Public Overrides ReadOnly Property DocumentType As Interfaces.Cad.DocumentType
        Get
            Return _internalRow.DocumentType
        End Get
    End Property

    Private ReadOnly Property IItem_Variables As IDictionary Implements IItem.Variables
        Get
            ' The item itself is the dictionary handed out, so callers of IItem.Variables work on
            ' this instance's variables.
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Guards every read and write of _count made through the Count property.
    ''' </summary>
    Dim _countLock As New Object

    Public Property Count() As Integer
        Get
            SyncLock _countLock
                Return _count
            End SyncLock
        End Get
        Set(ByVal value As Integer)
            ' The comparison runs outside the lock, so only the assignment is serialized. Both
            ' Count and Quantity are announced because Quantity is derived from _count.
            If _count <> value Then
                SyncLock _countLock
                    _count = value
                End SyncLock
                OnPropertyChanged(New PropertyChangedEventArgs("Count"))
                OnPropertyChanged(New PropertyChangedEventArgs("Quantity"))
            End If
        End Set
    End Property

    Private ReadOnly Property IItem_Count As Integer Implements IItem.Count
        Get
            Return Count
        End Get
    End Property

    ReadOnly Property Quantity() As Double
        Get
            ' Reads _count without taking _countLock. For example, a count of 3 and a
            ' QuantityPerItem of 2.5 give 7.5. On a reference whose own per-item value is 0, the
            ' referenced item's value is used instead.
            Return _count * Me.QuantityPerItem
        End Get
    End Property

    Public Overridable ReadOnly Property Index As Integer
        Get
            Return _index
        End Get
    End Property

    ''' <summary>
    ''' Writes this class's index field. ItemReference overrides Index to return its own read-only
    ''' index, so this call has no visible effect on a reference's Index.
    ''' </summary>
    Friend Sub SetIndex(newIndex As Integer)
        _index = newIndex
    End Sub

    Public Overridable Property TotalCount As Integer
        Get
            ' A reference reports its referenced item's total, so all references to one item share
            ' one value.
            If TypeOf Me Is ItemReference Then
                Return DirectCast(Me, ItemReference).ReferencedItem.TotalCount
            End If
            Return _totalCount
        End Get
        Set(value As Integer)
            If TypeOf Me Is ItemReference Then
                Dim a = DirectCast(Me, ItemReference).ReferencedItem.TotalCount
                If a <> value Then
                    ' The reference raises its own TotalCount event after writing through to the
                    ' referenced item.
                    DirectCast(Me, ItemReference).ReferencedItem.TotalCount = value
                    OnPropertyChanged(New PropertyChangedEventArgs("TotalCount"))
                End If
            Else
                If _totalCount <> value Then
                    _totalCount = value
                    OnPropertyChanged(New PropertyChangedEventArgs("TotalCount"))
                End If
            End If
        End Set
    End Property

    Public Overridable Property MultipliedTotalCount As Integer
        Get
            If TypeOf Me Is ItemReference Then
                ' Works the same way as TotalCount: a reference reads and writes the referenced
                ' item's value, and the event is raised only when the value actually changes.
                Return DirectCast(Me, ItemReference).ReferencedItem.MultipliedTotalCount
            End If
            Return _multipliedTotalCount
        End Get
        Set(value As Integer)
            If TypeOf Me Is ItemReference Then
                Dim a = DirectCast(Me, ItemReference).ReferencedItem.MultipliedTotalCount
                If a <> value Then
                    DirectCast(Me, ItemReference).ReferencedItem.MultipliedTotalCount = value
                    OnPropertyChanged(New PropertyChangedEventArgs("MultipliedTotalCount"))
                End If
            Else
                If _multipliedTotalCount <> value Then
                    _multipliedTotalCount = value
                    OnPropertyChanged(New PropertyChangedEventArgs("MultipliedTotalCount"))
                End If
            End If
        End Set
    End Property

    Private ReadOnly Property IItem_TotalCount As Integer Implements IItem.TotalCount
        Get
            Return Me.TotalCount
        End Get
    End Property

    Property QuantityPerItem() As Double
        Get
            If TypeOf Me Is ItemReference Then
                ' A reference's own value of 0 means it inherits. For example, own 0 with
                ' referenced 4 gives 4, while own 2 gives 2 whatever the referenced item holds.
                If _quantityPerItem = 0 Then
                    Return DirectCast(Me, ItemReference).ReferencedItem.QuantityPerItem()
                Else
                    Return _quantityPerItem
                End If
            End If
            Return _quantityPerItem
        End Get
        Set(ByVal Value As Double)
            If False And TypeOf Me Is ItemReference Then
                If _quantityPerItem = 0 Then
                End If
                Dim a = DirectCast(Me, ItemReference).ReferencedItem.QuantityPerItem
                If a <> Value Then
                    DirectCast(Me, ItemReference).ReferencedItem.QuantityPerItem = Value
                    OnPropertyChanged(New PropertyChangedEventArgs("QuantityPerItem"))
                    OnPropertyChanged(New PropertyChangedEventArgs("Quantity"))
                End If
            Else
                ' The value is stored on this instance. On a reference, a non-zero value then wins
                ' in the getter, and setting 0 restores inheritance from the referenced item.
                ' Quantity is announced too because it depends on this value.
                If _quantityPerItem <> Value Then
                    _quantityPerItem = Value
                    OnPropertyChanged(New PropertyChangedEventArgs("QuantityPerItem"))
                    OnPropertyChanged(New PropertyChangedEventArgs("Quantity"))
                End If
            End If
        End Set
    End Property


    Public ReadOnly Property UnitOfMeasure As Double?
        Get
            ' Gives Nothing, not 0, when there is no row, so callers can tell "no row" apart from
            ' a row value.
            If _internalRow Is Nothing Then
                Return Nothing
            End If
            Return _internalRow.UnitOfMeasure
        End Get
    End Property


    Public Property TotalQuantity As Double
        Get
            ' A reference reads and writes the referenced item's total quantity, so the value is
            ' shared across references.
            If TypeOf Me Is ItemReference Then
                Return DirectCast(Me, ItemReference).ReferencedItem.TotalQuantity()
            Else
                Return _totalQuantity
            End If
        End Get
        Set(value As Double)
            If TypeOf Me Is ItemReference Then
                Dim a = DirectCast(Me, ItemReference).ReferencedItem.TotalQuantity()
                If a <> value Then
                    DirectCast(Me, ItemReference).ReferencedItem.TotalQuantity = value
                    OnPropertyChanged(New PropertyChangedEventArgs("TotalQuantity"))
                End If
            Else
                If _totalQuantity <> value Then
                    _totalQuantity = value
                    OnPropertyChanged(New PropertyChangedEventArgs("TotalQuantity"))
                End If
            End If
        End Set
    End Property

    Private ReadOnly Property IItem_TotalQuantity As Double Implements IItem.TotalQuantity
        Get
            Return TotalQuantity
        End Get
    End Property

    Public Property Position As Integer
        Get
            Return _position
        End Get
        Set(value As Integer)
            ' The event is raised only on an actual change, so setting the same position twice is
            ' silent.
            If _position <> value Then
                _position = value
                OnPropertyChanged(New PropertyChangedEventArgs("Position"))
            End If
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

    ReadOnly Property Id As String Implements IItem.Id
        Get
            Return _id
        End Get
    End Property

    Public ReadOnly Property References As ConcurrentDictionary(Of String, ItemReference)
        Get
            Return _references
        End Get
    End Property

    ''' <summary>
    ''' By default, an item has no child items. To create a hierarchy of items, an item reference has to 
    ''' be added to a subnode. The reference of the subnode then becomes a child item of the parent node.
    ''' </summary>
    ''' <value>The collection of child items.</value>
    ''' <remarks></remarks>
    Overridable ReadOnly Property ChildItems As IEnumerable(Of SolbeLia.ObveVik.Activities.Api.IItem) Implements SolbeLia.ObveVik.Activities.Api.IItem.ChildItems
        Get
            ' Evaluated lazily on every enumeration, so children added to References later do show
            ' up. The children are the referenced items, not the reference wrappers. Their order
            ' follows ConcurrentDictionary enumeration, which has no defined order.
            Return _references.Values.Select(Function(r) r.ReferencedItem)
        End Get
    End Property

    ''' <summary>
    ''' Gets the row underlying this item. May differ from the base row of the item e.g. if the item 
    ''' definition specifies a custom corresponding child row is used (see <see cref="TableItemDefinitionSection.ChildConfiguration"/>.
    ''' </summary>
    ''' <value>The underlying row.</value>
    ''' <remarks></remarks>
    Public ReadOnly Property BomRow As BomRow
        Get
            ' The row this item represents. InternalBomRow, the row used for variables and
            ' document data, is kept separately and can differ from it.
            Return _row
        End Get
    End Property

    ''' <summary>
    ''' ItemReference overrides this to resolve its row through a delegate each time it is read.
    ''' </summary>
    Friend Overridable ReadOnly Property InternalBomRow As BomRow
        Get
            Return _internalRow
        End Get
    End Property


    Private ReadOnly Property IItem_BomRow As IBomRow Implements Activities.Api.IItem.BomRow
        Get
            ' Returns the base field, not the overridable InternalBomRow, so on a reference the
            ' IItem view does not go through the reference's delegate.
            Return _internalRow
        End Get
    End Property

    ReadOnly Property Level As Integer
        Get
            ' No row gives 0 whatever the offset. Otherwise the result is the row level plus the
            ' offset: row level 2 with offset 1 gives 3.
            If BomRow Is Nothing Then
                Return 0
            Else
                Return BomRow.Level + _levelOffset
            End If

        End Get
    End Property

    Property LevelOffset As Integer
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

    Public Overridable ReadOnly Property ReferencedItemCache As Cache
        Get
            ' On a plain item this is the same object as ItemCache. ItemReference overrides it
            ' with the cache of the non-reference item at the end of its chain.
            Return _itemCache
        End Get
    End Property

    Private ReadOnly Property IItem_Document As Activities.Api.IDocument Implements Activities.Api.IItem.Document
        Get
            ' Dereferences _internalRow without a check, so an internal row is required.
            Return _internalRow.ReferencedDocument
        End Get
    End Property

    Private ReadOnly Property IItem_Parent As SolbeLia.ObveVik.Activities.Api.IItem Implements IItem.Parent
        Get
            Return Me.Parent
        End Get
    End Property

    Public Overrides ReadOnly Property AllCacheItems As IEnumerable(Of CacheItem)
        Get
            ' Collects cache items in this order: the referenced document, the referenced
            ' configuration, every configuration cache, then the item's own cache. Distinct drops
            ' entries that appear in several caches. With a BomRow present, its document and
            ' configuration references must be non-null.
            Dim a As New List(Of CacheItem)
            If BomRow IsNot Nothing Then
                a.AddRange(BomRow.ReferencedDocument.Cache.Items)
                a.AddRange(BomRow.ReferencedConfiguration.Cache.Items)
                a.AddRange(BomRow.AllConfigurationsCaches.SelectMany(Function(c) c.Items))
            End If
            a.AddRange(Me.ItemCache.Items)
            Return a.Distinct()
        End Get
    End Property

    Protected Overridable ReadOnly Property AssignmentDefinitions As IEnumerable(Of AssignVariableValueSection)
        Get
            If _definition Is Nothing Then
                ' An empty array instead of Nothing lets CreateVariable and the reference's Union
                ' enumerate it without a check.
                Return (New AssignVariableValueSection() {})
            End If
            Return _definition.CachedAssignmentDefinitions
        End Get
    End Property

    Default Overrides ReadOnly Property Variable( _
            variableRef As String) As VariableProxy
        Get
            ' The base source is tried first. The internal row is consulted only when the base has
            ' no proxy, and the result stays Nothing if neither has one.
            Dim a = MyBase.Variable(variableRef)
            If a Is Nothing AndAlso _internalRow IsNot Nothing Then
                a = _internalRow.Variable(variableRef)
            End If
            Return a
        End Get
    End Property

    Protected Overrides Function CreateVariable(definition As VariableSection, initialValue As String) As VariableProxy
        Dim row = Me.InternalBomRow
        ' Only the first assignment whose variable Id matches is used. Precedence is: a lookup
        ' table, then a non-empty expression, then a source variable (writable or read-only by
        ' WriteToSourceVariable), and finally a plain item proxy. For example, an assignment with
        ' both a lookup table and an expression yields a LookupVariableProxy.
        For Each a In Me.AssignmentDefinitions
            If (a.Variable.Id = definition.Id) Then
                If a.LookupTable Is Nothing Then
                    If String.IsNullOrEmpty(a.Expression) Then
                        If a.SourceVariable Is Nothing Then
                            Return New ItemVariableProxy(Me, definition, initialValue)
                        Else
                            If a.WriteToSourceVariable Then
                                Return New AssignmentVariableProxy(Me, a, row, initialValue)
                            Else
                                Return New ReadonlyAssignmentVariableProxy(Me, a, row, initialValue)
                            End If
                        End If
                    Else
                        Return New ExpressionVariableProxy(Me, a, row, initialValue)
                    End If
                Else
                    Return New LookupVariableProxy(Me, a, row, initialValue)
                End If
            End If
        Next
        ' Variables without a matching assignment become plain item variables holding
        ' initialValue.
        Return New ItemVariableProxy(Me, definition, initialValue)
    End Function

    Friend Overrides Function GetValidationTypes(variableRef As String) As IEnumerable(Of VariableValidationType)
        Dim a = MyBase.GetValidationTypes(variableRef)
        Dim b As IEnumerable(Of VariableValidationType)
        ' Results are cached per variableRef. The cached value is a deferred query, so it is
        ' re-evaluated against the current Validations each time it is enumerated.
        If _cahcedValidations.ContainsKey(variableRef) = True Then
            b = _cahcedValidations(variableRef)
        Else
            Dim itemDefinition = _definition
            ' A reference takes validations from its referenced item's definition, not from its
            ' own.
            If TypeOf Me Is ItemReference Then
                itemDefinition = DirectCast(Me, ItemReference).ReferencedItem._definition
            End If
            If itemDefinition Is Nothing Then
                ' With no definition, only the base types are returned and nothing is cached, so
                ' the lookup is repeated on the next call.
                Return a
            End If

            Dim g = itemDefinition.FindParent(Of ItemTableSection)()
            ' Validations come from the ItemTableSection that contains the definition and are
            ' filtered to entries whose variable Id equals variableRef.
            Dim d = From v In g.Validations.FindChildren(Of VariableValidationSection)(Nothing) Where v.Variable IsNot Nothing AndAlso v.Variable.Id = variableRef
            b = From v In d Select v.Type
            _cahcedValidations(variableRef) = b
        End If
        ' Union removes types that appear both in the base result and in the table.
        Return a.Union(b)

    End Function

#End Region

#Region "Methods"

    ''' <summary>
    ''' The base is disposed first. The parent link is then dropped, the owned cache disposed and
    ''' cleared, and every subscription disposed before the list is emptied.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)

        _parent = Nothing
        If _itemCache IsNot Nothing Then
            _itemCache.Dispose()
            _itemCache = Nothing
        End If
        For Each d In _subscriptions
            d.Dispose()
        Next
        _subscriptions.Clear()

    End Sub

    Protected Overrides Sub NotifyOnNext(value As Library.FeedBase)
        ' Besides the base handling, cache item value changes are passed on to the document
        ' references with this item as the source. References subscribe this method to their
        ' underlying item, so they forward those changes too.
        MyBase.NotifyOnNext(value)
        Dim cic = TryCast(value, CacheItemValueChangedFeed)
        If cic IsNot Nothing Then
            _documentReferences.NotifyCacheItemChanged(Me, cic)
        End If
    End Sub

    Public Overrides Function ToString() As String
        ' Shows the runtime type name, such as "ItemReference", followed by the id.
        Return Me.GetType().Name & " " & _id
    End Function


    Protected Overrides ReadOnly Property ISelection_FullPath As String
        Get
            ' An empty string rather than Nothing is returned when there is no row.
            If Me.BomRow Is Nothing Then
                Return String.Empty
            End If
            Return Me.BomRow.FullPath
        End Get

    End Property

    Public Overrides ReadOnly Property ReferencedDocument As DocumentReference
        Get
            If Me.BomRow Is Nothing Then
                Return Nothing
            End If
            Return Me.BomRow.ReferencedDocument
        End Get
    End Property

    Protected Overrides Function ResolveStaticClassificationBitmask() As SolbeLia.Interfaces.Cad.ClassificationBitmask
        If Me.BomRow IsNot Nothing Then
            Return Me.BomRow.Classification
        End If
        ' Items without a row are classified as unknown entities.
        Return Interfaces.Cad.ClassificationBitmask.UnknownEntity
    End Function


    Public Overrides ReadOnly Property ReferencedConfiguration As DocumentReference
        Get
            If Me.BomRow Is Nothing Then
                Return Nothing
            End If
            Return Me.BomRow.ReferencedConfiguration
        End Get
    End Property

    Public Overridable ReadOnly Property Root As Item
        Get
            ' A plain item is its own root. ItemReference overrides this to walk up the parent
            ' chain.
            Return Me
        End Get
    End Property

    Public Overridable ReadOnly Property SelectionInfo As Interfaces.Cad.ISelectionInfo Implements IItem.SelectionInfo
        Get
            Return _selectionInfo
        End Get
    End Property

    Public Overridable ReadOnly Property Parent As Item
        Get
            Return _parent
        End Get
    End Property

    ReadOnly Property DefinitionName As String Implements IItem.DefinitionName
        Get
            ' The item's own definition name wins. A reference without one falls back to its
            ' referenced item, and anything else gives an empty string.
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

    ReadOnly Property IsUsingCustomParentId As Boolean Implements Activities.Api.IItem.IsUsingCustomParentId
        Get
            ' True only for a TableItemDefinitionSection with a non-empty parent id expression.
            Dim d = TryCast(Me.Definition, TableItemDefinitionSection)
            If d Is Nothing Then
                Return False
            Else
                Return (Not String.IsNullOrEmpty(d.ParentIdExpression))
            End If

        End Get
    End Property

    ReadOnly Property IsUsingCustomId As Boolean Implements Activities.Api.IItem.IsUsingCustomId
        Get
            ' True only for a TableItemDefinitionSection with a non-empty item id expression.
            Dim d = TryCast(Me.Definition, TableItemDefinitionSection)
            If d Is Nothing Then
                Return False
            Else
                Return (Not String.IsNullOrEmpty(d.ItemIdExpression))
            End If

        End Get
    End Property

    ReadOnly Property IsImplicitChild As Boolean Implements Activities.Api.IItem.IsImplicitChild
        Get
            ' Any definition that is not a TableItemDefinitionSection counts as not being an
            ' implicit child.
            Dim d = TryCast(Me.Definition, TableItemDefinitionSection)
            If d Is Nothing Then
                Return False
            Else
                Return d.TreatAsChildItem
            End If
        End Get
    End Property


    Function IsDescendantOf(item As Item) As Boolean Implements IItem.IsDescendantOf
        ' The walk starts at the parent, so an item is never its own descendant. If Nothing is
        ' passed, the walk ends at Nothing and the result is True.
        Dim p = Me
        Do Until p Is Nothing
            p = p.Parent
            If p Is item Then
                Return True
            End If
        Loop
        Return False
    End Function

    Function IsParentOf(item As Item) As Boolean Implements IItem.IsParentOf
        Dim parentCandidate = Me
        ' A reference is compared through its referenced item. Matching the candidate itself
        ' counts, so an item counts as a parent of itself.
        If TypeOf Me Is ItemReference Then
            parentCandidate = DirectCast(Me, ItemReference).ReferencedItem
        End If
        If parentCandidate Is item Then
            Return True
        End If
        ' The search is depth-first through every reference in References, and each reference
        ' repeats the same check on its own References.
        For Each r In References.Values
            If r.IsParentOf(item) Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing Then
            Return False
        ElseIf TypeOf obj Is Item Then
            ' The runtime type is not compared, so a reference and a plain item with the same id
            ' and selection name are equal.
            Dim other = DirectCast(obj, Item)
            ' Equality uses the id, plus the selection name when the items have a selection.
            ' GetHashCode uses the same fields so hashed collections agree with Equals.
            If _selectionInfo Is Nothing Then
                Return other._selectionInfo Is Nothing AndAlso _id.Equals(other._id)
            Else
                Return other._selectionInfo IsNot Nothing AndAlso _id.Equals(other._id) AndAlso _selectionInfo.Name.Equals(other._selectionInfo.Name)
            End If
        Else
            Return False
        End If
    End Function

    Public Overrides Function GetHashCode() As Integer
        If _selectionInfo Is Nothing Then
            Return _id.GetHashCode()
        Else
            ' Or-combining the two hashes keeps equal items at equal hashes because both use the
            ' same fields as Equals.
            Return _id.GetHashCode Or _selectionInfo.Name.GetHashCode
        End If
    End Function

#End Region

    Private Sub Item_VariableValueChanged(sender As Object, e As VariableValueChangedEventArgs)
        ' Re-validates only the variable that changed.
        ValidateVariable(e.VariableRef)
    End Sub

    Friend Function GetPotentialChildRows(ByVal parentRow As BomRow) As IEnumerable(Of BomRow)
        ' CType throws for a definition that is a different section type, while a missing
        ' definition passes through as Nothing.
        Dim tableDefinition = CType(Me.Definition, TableItemDefinitionSection)
        If tableDefinition Is Nothing Then
            ' Without a definition, every child row is a candidate.
            Return parentRow.Children
        Else
            ' The checks run in order: no classification, then a top-level auxiliary item, and
            ' both give an empty set before IncludeComponents is consulted.
            If tableDefinition.Classification Is Nothing Then
                Return New BomRow() {}
            End If

            If tableDefinition.IsTopLevelAuxiliaryItem Then
                Return New BomRow() {}
            End If

            If tableDefinition.IncludeComponents = True Then
                Return parentRow.Children
            Else
                Return New BomRow() {}
            End If
        End If
    End Function

End Class

''' <summary>
''' Places an existing item under another parent. It hands counts, flags, variables and change
''' events to the item it wraps, while keeping its own parent, index, row number and property bag.
''' </summary>
Public Class ItemReference
    Inherits Item

#Region "Fields"

    Friend Sub New(ByVal definition As TableItemReferenceDefinitionSection, ByVal parent As Item, ByVal referencedItem As Item, ByVal index As Integer, ByVal rowNumber As Integer, Optional ByVal ignoreItemDefinition As Boolean = False, Optional ByVal bomRow As BomRow = Nothing)
        ' The base constructor receives the reference definition together with the referenced
        ' item.
        MyBase.New(definition, referencedItem)
        _parent = parent
        _referencedItem = referencedItem
        Dim i As Item = Me
        ' Follows nested references down to the first real item. The subscription and cache
        ' therefore always come from the underlying item, however deep the chain is.
        Do While i IsNot Nothing
            If Not TypeOf i Is ItemReference Then
                Exit Do
            Else
                i = DirectCast(i, ItemReference).ReferencedItem
            End If
        Loop
        _referencedItemSubscription = i.Subscribe(AddressOf Me.NotifyOnNext)
        _referencedItemCache = i.ItemCache
        _ignoreItemDefinition = ignoreItemDefinition
        _index = index
        _rowNumber = rowNumber

        'through the references we may have a top level bom row (e.g. if an itemreference to assembly in a drawing?)
        'if its not a referenced root item we pass it as initially bomrow
        If bomRow Is Nothing Then
            ' Without an explicit row, the lambda calls the base InternalBomRow on every read, so
            ' later changes to the base row are seen. A supplied row stays fixed for the life of
            ' the reference.
            _internalBomRow = Function() MyBase.InternalBomRow
        Else
            _internalBomRow = Function() bomRow
        End If
    End Sub

    ''' <summary>
    ''' When True, the referenced item's assignment definitions are not merged into this reference's
    ''' assignments.
    ''' </summary>
    Private ReadOnly _ignoreItemDefinition As Boolean

    Public Overrides Property IsDummy As Boolean
        Get
            ' Both reading and writing go to the referenced item, so every reference to one item
            ' shares this flag.
            Return ReferencedItem.IsDummy
        End Get
        Set(value As Boolean)
            ReferencedItem.IsDummy = value
        End Set
    End Property

    Friend Overrides ReadOnly Property InternalBomRow As BomRow
        Get
            Return _internalBomRow()
        End Get
    End Property

    ''' <summary>
    ''' Set once at construction and independent of Item.SetIndex.
    ''' </summary>
    Private ReadOnly _index As Integer
    Public Overrides ReadOnly Property Index As Integer
        Get
            Return _index
        End Get
    End Property

    Private ReadOnly _rowNumber As Integer
    ReadOnly Property RowNumber As Integer
        Get
            Return _rowNumber
        End Get
    End Property

    Public Overrides ReadOnly Property ReferencedItemCache As Cache
        Get
            ' This is the cache of the non-reference item found by the constructor's walk, not
            ' necessarily that of the direct referenced item.
            Return _referencedItemCache
        End Get
    End Property

    ''' <summary>
    ''' A parent field kept separately from the base item's parent. ChangeParent rewires it without
    ''' touching any References collection.
    ''' </summary>
    Private _parent As Item
    Public Overrides ReadOnly Property Parent As Item
        Get
            Return _parent
        End Get
    End Property

    Friend Sub ChangeParent(newParent As Item)
        _parent = newParent
    End Sub

#End Region


    ''' <summary>
    ''' Declared WithEvents so the handlers below can re-raise the referenced item's events.
    ''' </summary>
    WithEvents _referencedItem As Item
    ReadOnly Property ReferencedItem As Item
        Get
            Return _referencedItem
        End Get
    End Property

#Region "Properties"

    Private _referencedItemSubscription As IDisposable

    Public Overrides ReadOnly Property ChildItems As IEnumerable(Of Activities.Api.IItem)
        Get
            Return _referencedItem.ChildItems
        End Get
    End Property

    ReadOnly Property ReferenceKey As String
        Get
            ' Built as referenced id, "@@@", then parent id: a reference to "A" under "P" gives
            ' "A@@@P". Parent must be set before this is read.
            Return $"{Me.ReferencedItem.Id}@@@{Me.Parent.Id}"
        End Get
    End Property

    Public Function GetProperty(name As String) As Object
        Dim value As Object = Nothing
        ' Returns Nothing for unknown names. Names match case-insensitively under the invariant
        ' culture.
        _properties.TryGetValue(name, value)
        Return value
    End Function

    Public Sub SetProperty(name As String, value As Object)
        ' Adds the name or overwrites any previous value.
        _properties.AddOrUpdate(name, addValueFactory:=Function() value, updateValueFactory:=Function(key, previous) value)
    End Sub

    Public Overrides ReadOnly Property AllCacheItems As IEnumerable(Of CacheItem)
        Get
            Dim urg = MyBase.AllCacheItems
            ' Union appends the underlying item's cache items and drops duplicates of entries
            ' already collected by the base.
            Return urg.Union(Me.ReferencedItemCache.Items)
        End Get
    End Property

    Default Overrides ReadOnly Property Variable( _
           variableRef As String) As VariableProxy
        Get
            ' The reference's own variables, and through the base its row's variables, win. The
            ' referenced item is tried last, and since it may itself be a reference, lookup can
            ' descend a whole chain.
            Dim a = MyBase.Variable(variableRef)
            If a Is Nothing Then
                Return Me.ReferencedItem.Variable(variableRef)
            Else
                Return a
            End If
        End Get
    End Property

#End Region

#Region "Methods"

    Private ReadOnly _subscriptions As New List(Of IDisposable)

    Private ReadOnly _properties As New ConcurrentDictionary(Of String, Object)(StringComparer.InvariantCultureIgnoreCase)

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)

        ' Unsubscribes from the underlying item's feed after the base has disposed.
        If _referencedItemSubscription IsNot Nothing Then
            _referencedItemSubscription.Dispose()
            _referencedItemSubscription = Nothing
        End If

        For Each d In _subscriptions
            d.Dispose()
        Next


    End Sub

#Region "ReferencedItem members"

    Private Sub _referencedItem_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _referencedItem.PropertyChanged
        ' Re-raises the referenced item's property changes so that listeners on the reference see
        ' them.
        OnPropertyChanged(e)
    End Sub


    Private Sub _referencedItem_VariableValueChanged(sender As Object, e As VariableValueChangedEventArgs) Handles _referencedItem.VariableValueChanged
        ' Only variables known to this reference are re-notified. Others are ignored.
        If Me.HasVariable(e.VariableRef) Then
            Dim vp = Me.Variable(e.VariableRef)
            vp.NotifyValueChanged()
        End If
    End Sub

    Public Overrides Property TotalCount() As Integer
        Get
            Return _referencedItem.TotalCount
        End Get
        Set(ByVal value As Integer)
            Dim c = _referencedItem.TotalCount
            ' The referenced item is written only on an actual change. Because its PropertyChanged
            ' is forwarded as well, listeners on the reference can receive TotalCount along both
            ' paths.
            If c <> value Then
                _referencedItem.TotalCount = value
                OnPropertyChanged(New PropertyChangedEventArgs("TotalCount"))
            End If
        End Set
    End Property

    Protected Overrides ReadOnly Property IItem_Definition As IItemDefinition
        Get
            ' Exposes the referenced item's definition rather than the reference's own definition.
            Return Me.ReferencedItem.Definition
        End Get
    End Property

    Protected Overrides ReadOnly Property AssignmentDefinitions As IEnumerable(Of AssignVariableValueSection)
        Get
            ' The reference's own assignments come first, so in CreateVariable's first-match
            ' search they win over the referenced item's assignments for the same variable Id. For
            ' example, if both define variable "X", the reference's own rule is used.
            If (Not Me._ignoreItemDefinition) And (Me.ReferencedItem.Definition IsNot Nothing) Then
                Dim s = Me.ReferencedItem.Definition.CachedAssignmentDefinitions
                Dim l = MyBase.AssignmentDefinitions
                Return l.Union(s)
            End If
            Return MyBase.AssignmentDefinitions
        End Get
    End Property

    Private _referencedItemCache As Cache


    Public Overrides ReadOnly Property Root As Item
        Get
            ' Climbs the Parent links to the topmost item, which for a plain item is the one with
            ' no parent.
            Dim urg As Item = Me
            While urg.Parent IsNot Nothing
                urg = urg.Parent
            End While
            Return urg
        End Get
    End Property

    ''' <summary>
    ''' As the bomrows are resolve dynamically the the item references may change their bomrow over time 
    ''' (technically an item state variable).
    ''' As such we expose this dynamic resolution here as function to not bind to a reference beforehand.
    ''' </summary>
    ''' <value>The applicable <see cref="BomRow"/>.</value>
    ''' <remarks></remarks>
    Dim _internalBomRow As Func(Of BomRow)

#End Region


#End Region

End Class

End Namespace
