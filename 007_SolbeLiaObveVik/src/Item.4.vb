' Models a bill-of-materials entry and a reference that places an existing entry under another
' parent. Item looks up variables first in its own variable source and then in its internal BOM
' row, and picks a proxy type for each variable from its assignment definitions. Counts,
' quantities, caches and validation rules come from the BOM row, the item definition and the
' parent table. ItemReference passes counts, quantities and unresolved variable lookups to the
' item it points at, and follows chains of references to listen to the innermost item. It
' re-raises that item's property and variable changes as its own, and disposal releases the caches
' and subscriptions each object holds.
Imports System.ComponentModel
Imports System.Reactive.Linq
Imports SolbeLia.Cad.Document
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.ObveVik.Profile.Sections
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Interfaces.Cad.Extensions
Imports SolbeLia.Library.Contracts.Extensions
Imports System.Collections.Concurrent
Namespace SolbeLia.ObveVik
    Partial Public Class Item
        Inherits VariableSource
        Implements IItem

        ''' <summary>
        ''' Returns Nothing when there is no internal BOM row, so callers must handle a missing
        ''' dictionary as well as an empty one.
        ''' </summary>
        Private Shared Function GetInitialVars(item As Item) As IDictionary(Of String, Object)
            Return If(item.InternalBomRow Is Nothing, Nothing, item.InternalBomRow.InitialVariableValues)

        End Function

        Friend ReadOnly Property Definition As TableItemDefinitionSectionBase

        Protected Overridable ReadOnly Property IItem_Definition As IItemDefinition Implements IItem.Definition
            Get
                Return _Definition
            End Get
        End Property

        Public ReadOnly Property SelectionType As SelectionType Implements IItem.SelectionType
            Get
                ' With no BOM row the item counts as a plain item selection; otherwise the
                ' selection type comes from the row's referenced configuration.
                Return If(BomRow Is Nothing, SelectionType.Item, BomRow.ReferencedConfiguration.SelectionType)
            End Get
        End Property

        Public ReadOnly Property RepresentsItem As Boolean
            Get
                ' Without a definition, the item represents an item only when it has no BOM row;
                ' with a definition, only a TableItemDefinitionSection can answer, and any other
                ' definition subtype yields False.
                If _Definition Is Nothing Then
                    Return BomRow Is Nothing
                End If
                Dim tableDefinition As TableItemDefinitionSection = TryCast(_Definition, TableItemDefinitionSection)

                If tableDefinition Is Nothing Then
                    Return False
                Else
                    Return tableDefinition.RepresentsItem
                End If

            End Get
        End Property

        Public Property IsAuxiliary As Boolean

        Protected Overrides ReadOnly Property ISelection_Parent As ISelection
            Get
                Return Parent
            End Get
        End Property

        Public Overrides ReadOnly Property DocumentType As Interfaces.Cad.DocumentType
            Get
                ' Reads _internalRow without a null check, so it requires an internal row to be
                ' present, unlike UnitOfMeasure below.
                Return _internalRow.DocumentType
            End Get
        End Property

        Private ReadOnly Property IItem_Variables As IDictionary Implements IItem.Variables
            Get
                ' The item itself serves as the IItem variable dictionary, so that view shares all
                ' state with this object's variable lookups.
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' Guards _Count for the Count getter and setter.
        ''' </summary>
        ReadOnly _countLock As New Object()

        Public Property Count As Integer
            Get
                SyncLock _countLock
                    Return _Count
                End SyncLock
            End Get
            Set(value As Integer)
                ' Notifications fire only on a real change, and Quantity is raised as well because
                ' it is derived from Count; e.g. Count going from 3 to 4 with QuantityPerItem 2.5
                ' moves Quantity from 7.5 to 10.
                If _Count <> value Then
                    SyncLock _countLock
                        _Count = value
                    End SyncLock
                    OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Count)))
                    OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Quantity)))
                End If
            End Set
        End Property

        Public ReadOnly Property Quantity As Double
            Get
                ' Not stored: the product of this object's own count and the per-item quantity,
                ' which for a reference comes from the referenced item.
                Return _Count * QuantityPerItem
            End Get
        End Property


        Public Overridable ReadOnly Property Index As Integer

        Public Overridable Property TotalCount As Integer
            Get
                ' For an ItemReference the total count lives on the referenced item, so every
                ' reference to the same item reads and writes one shared value.
                Return If(TypeOf Me Is ItemReference, CType(Me, ItemReference).ReferencedItem.TotalCount, _TotalCount)
            End Get
            Set(value As Integer)
                ' Writing through a reference changes the shared referenced item, and this object
                ' then raises TotalCount for its own listeners.
                If TypeOf Me Is ItemReference Then
                    Dim refItem As ItemReference = CType(Me, ItemReference)
                    Dim oldValue As Integer = refItem.ReferencedItem.TotalCount

                    If (oldValue <> value) Then
                        refItem.ReferencedItem.TotalCount = value
                        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(TotalCount)))
                    End If
                Else
                    If _TotalCount <> value Then
                        _TotalCount = value
                        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(TotalCount)))
                    End If
                End If
            End Set
        End Property

        Public Property QuantityPerItem As Double
            Get
                ' Per-item quantity is shared with the referenced item in the same way as
                ' TotalCount.
                Return If(TypeOf Me Is ItemReference, CType(Me, ItemReference).ReferencedItem.QuantityPerItem, _QuantityPerItem)
            End Get
            Set(value As Double)
                If TypeOf Me Is ItemReference Then
                    Dim refItem As ItemReference = CType(Me, ItemReference)
                    Dim oldValue As Double = refItem.ReferencedItem.QuantityPerItem

                    ' Both QuantityPerItem and the derived Quantity are raised here so listeners
                    ' on the reference see the change in the product.
                    If (oldValue <> value) Then
                        refItem.ReferencedItem.QuantityPerItem = value
                        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(QuantityPerItem)))
                        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Quantity)))
                    End If
                Else
                    If _QuantityPerItem <> value Then
                        _QuantityPerItem = value
                        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(QuantityPerItem)))
                        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Quantity)))
                    End If
                End If
            End Set
        End Property

        Public ReadOnly Property UnitOfMeasure As Double?
            Get
                ' Nothing without an internal row; otherwise the row's value, which may itself be
                ' Nothing.
                If (Me._internalRow Is Nothing) Then
                    Return Nothing
                End If
                Return Me._internalRow.UnitOfMeasure
            End Get
        End Property

        Public Property TotalQuantity As Double
            Get
                ' Same pass-through pattern as TotalCount; no Quantity notification is raised
                ' because Quantity depends only on Count and QuantityPerItem.
                Return If(TypeOf Me Is ItemReference, CType(Me, ItemReference).ReferencedItem.TotalQuantity, _TotalQuantity)
            End Get
            Set(value As Double)
                If TypeOf Me Is ItemReference Then
                    Dim refItem As ItemReference = CType(Me, ItemReference)
                    Dim oldValue As Double = refItem.ReferencedItem.TotalQuantity

                    If (oldValue <> value) Then
                        refItem.ReferencedItem.TotalQuantity = value
                        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(TotalQuantity)))
                    End If
                Else
                    If _TotalQuantity <> value Then
                        _TotalQuantity = value
                        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(TotalQuantity)))
                    End If
                End If
            End Set
        End Property

        Public Property Position As Integer
            Get
                Return _Position
            End Get
            Set(value As Integer)
                ' Equal values return early, so redundant writes raise no PropertyChanged.
                If _Position = value Then Return

                _Position = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Position)))
            End Set
        End Property

        ''' <summary>
        ''' IItem sees Position as read-only; writes go only through the public property.
        ''' </summary>
        Private ReadOnly Property IItem_Position As Integer Implements IItem.Position
            Get
                Return _Position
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

        Public ReadOnly Property Id As String

        ''' <summary>
        ''' References maps string keys to the references placed under this item; ChildItems
        ''' projects them to their targets, so children are the referenced items, not the reference
        ''' objects.
        ''' </summary>
        Public ReadOnly Property References As New ConcurrentDictionary(Of String, ItemReference)

        Public ReadOnly Property ChildItems As IEnumerable(Of IItem) Implements IItem.ChildItems
            Get
                Return From r In _references.Values Select r.ReferencedItem
            End Get
        End Property

        ''' <summary>
        ''' BomRow returns _Row while InternalBomRow and IItem.BomRow return _internalRow; Level,
        ''' SelectionType, FullPath, ReferencedDocument and AllCacheItems depend on _Row, not
        ''' _internalRow.
        ''' </summary>
        Public ReadOnly Property BomRow As BomRow
            Get
                Return _Row
            End Get
        End Property

        Friend ReadOnly Property InternalBomRow As BomRow
            Get
                Return _internalRow
            End Get
        End Property

        Private ReadOnly Property IItem_BomRow As IBomRow Implements IItem.BomRow
            Get
                Return _internalRow
            End Get
        End Property

        Public ReadOnly Property Level As Integer
            Get
                ' Row level plus the offset, or 0 without a row; e.g. row level 2 with LevelOffset
                ' 1 gives 3.
                Return If(BomRow Is Nothing, 0, BomRow.Level + _levelOffset)
            End Get
        End Property

        Public Property LevelOffset As Integer

        Public ReadOnly Property ItemCache As Cache

        Public Overridable ReadOnly Property ReferencedItemCache As Cache
            Get
                ' A plain item exposes its own cache; ItemReference overrides this with the
                ' innermost referenced item's cache.
                Return _ItemCache
            End Get
        End Property

        Private ReadOnly Property IItem_Document As IDocument Implements IItem.Document
            Get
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
                ' Builds a new List on each call in the order document cache, configuration cache,
                ' item cache; the first two are added only when a BOM row exists. ItemReference
                ' relies on the result being a List.
                Dim items As New List(Of CacheItem)

                If Me.BomRow IsNot Nothing Then
                    items.AddRange(Me.BomRow.ReferencedDocument.Cache.Items)
                    items.AddRange(Me.BomRow.ReferencedConfiguration.Cache.Items)
                End If

                items.AddRange(Me.ItemCache.Items)
                Return items
            End Get
        End Property


        Protected Overridable ReadOnly Property AssignmentDefinitions As IEnumerable(Of VariableSections.AssignVariableValueSection)
            Get
                ' Without a definition an empty array is returned, so CreateVariable falls through
                ' to a plain ItemVariableProxy.
                Return If(_Definition Is Nothing, New VariableSections.AssignVariableValueSection() {}, _Definition.CachedAssignmentDefinitions)
            End Get
        End Property

        Default Public Overrides ReadOnly Property Variable(variableRef As String) As VariableProxy

            Get
                ' Lookup order is this object's own variable source, then the internal row; the
                ' result is Nothing when neither has the variable.
                Dim var As VariableProxy = MyBase.Variable(variableRef)

                If var Is Nothing AndAlso _internalRow IsNot Nothing Then
                    var = _internalRow.Variable(variableRef)
                End If
                Return var

            End Get

        End Property

        ''' <summary>
        ''' The first assignment whose variable Id matches decides the proxy, checked in the order
        ''' lookup table, expression, source variable and write flag. E.g. no lookup table, an empty
        ''' expression and a source variable with WriteToSourceVariable False yield a
        ''' ReadonlyAssignmentVariableProxy. With no match a plain ItemVariableProxy is created.
        ''' </summary>
        Protected Overrides Function CreateVariable(definition As VariableSection, initialValue As String) As VariableProxy
            For Each assignment As VariableSections.AssignVariableValueSection In Me.AssignmentDefinitions
                If assignment.Variable.Id = definition.Id Then
                    ' if we have a lookup then pipe things to a lookup
                    If assignment.LookupTable Is Nothing Then
                        If String.IsNullOrEmpty(assignment.Expression) Then
                            If assignment.SourceVariable Is Nothing Then
                                Return New ItemVariableProxy(Me, definition, initialValue)
                            ElseIf assignment.WriteToSourceVariable Then
                                Return New AssignmentVariableProxy(Me, assignment, _internalRow, initialValue)
                            Else
                                Return New ReadonlyAssignmentVariableProxy(Me, assignment, _internalRow, initialValue)
                            End If
                        Else
                            Return New ExpressionVariableProxy(Me, assignment, _internalRow, initialValue)
                        End If
                    Else
                        Return New LookupVariableProxy(Me, assignment, _internalRow, initialValue)
                    End If
                End If
            Next
            Return New ItemVariableProxy(Me, definition, initialValue)
        End Function

        ''' <summary>
        ''' Caches, per variable ref, the validation types found in the parent table, so the table
        ''' search runs once per ref.
        ''' </summary>
        Private ReadOnly _cahcedValidations As New ConcurrentDictionary(Of String, IEnumerable(Of VariableValidationType))

        Friend Overrides Function GetValidationTypes(variableRef As String) As IEnumerable(Of VariableValidationType)
            ' The base validation types are always part of the result; Union merges them with the
            ' table's types and drops duplicates.
            Dim validationTypes = MyBase.GetValidationTypes(variableRef)

            Dim cachedValidations As IEnumerable(Of VariableValidationType)

            If _cahcedValidations.ContainsKey(variableRef) Then
                cachedValidations = _cahcedValidations(variableRef)
            Else
                ' For a reference, the referenced item's definition is used. When there is no
                ' definition, the base types are returned without caching, so a later call
                ' searches again.
                Dim itemDefinition As TableItemDefinitionSectionBase = _Definition

                If TypeOf Me Is ItemReference Then
                    itemDefinition = DirectCast(Me, ItemReference).ReferencedItem._Definition
                End If

                If itemDefinition Is Nothing Then
                    Return validationTypes
                End If

                ' Walks up from the definition to its ItemTableSection and keeps the validations
                ' whose variable Id equals variableRef.
                Dim parentTable = DirectCast(itemDefinition, ProfileSection).FindParent(Of ItemTableSection)()


                Dim validations = parentTable.Validations.FindChildren(Of VariableValidationSection).Where(Function(v) v.Variable.Id = variableRef)
                ' Select is lazy, so the cached entry is a query that is evaluated again each time
                ' it is enumerated, not a fixed list.
                cachedValidations = validations.Select(Function(v) v.Type)
                _cahcedValidations(variableRef) = cachedValidations
            End If

            Return validationTypes.Union(cachedValidations)

        End Function

        ''' <summary>
        ''' Base disposal runs first. The item cache is then disposed and set to Nothing so a
        ''' repeated call skips it, and every subscription is disposed before the list is cleared.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
            If _itemCache IsNot Nothing Then
                _itemCache.Dispose()
                _itemCache = Nothing
            End If

            For Each sub1 In _subscriptions
                sub1.Dispose()
            Next
            _subscriptions.Clear()

        End Sub

        Protected Overrides Sub NotifyOnNext(value As Library.FeedBase)
            MyBase.NotifyOnNext(value)
            ' Only cache-item value changes are forwarded to _documentReferences, with this item
            ' as the source; other feeds go to the base handling only.
            Dim cValue As CacheItemValueChangedFeed = TryCast(value, CacheItemValueChangedFeed)
            If cValue IsNot Nothing Then
                Me._documentReferences.NotifyCacheItemChanged(Me, cValue)
            End If
        End Sub


        Public Overrides Function ToString() As String
            ' Type name plus Id, e.g. "ItemReference " followed by the Id.
            Return Me.GetType().Name & " " & Id
        End Function

        Protected Overrides ReadOnly Property ISelection_FullPath As String
            Get
                ' An empty string stands in for the path when there is no BOM row.
                Return If(BomRow Is Nothing, String.Empty, BomRow.FullPath)
            End Get
        End Property

        Public Overrides ReadOnly Property ReferencedDocument As DocumentReference
            Get
                Return If(BomRow Is Nothing, Nothing, BomRow.ReferencedDocument)
            End Get
        End Property

        Protected Overrides Function ResolveStaticClassificationBitmask() As ClassificationBitmask

            ' Without a BOM row the classification falls back to the Document bitmask.
            Return If(BomRow Is Nothing, ClassificationBitmask.Document, BomRow.Classification)

        End Function

        Public Overrides ReadOnly Property ReferencedConfiguration As DocumentReference
            Get
                Return If(BomRow Is Nothing, Nothing, BomRow.ReferencedConfiguration)
            End Get
        End Property

        ''' <summary>
        ''' A plain item is its own root; ItemReference overrides this to walk up Parent.
        ''' </summary>
        Public Overridable ReadOnly Property Root As Item
            Get
                Return Me
            End Get
        End Property

        Public Overridable ReadOnly Property Parent As Item
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property DefinitionName As String
            Get
                ' we need to handle not having a real title
                If _Definition Is Nothing Then
                    ' For a reference without its own definition, the name comes from the
                    ' referenced item, recursively; a plain item without a definition gets an
                    ' empty string.
                    Return If(TypeOf Me Is ItemReference, CType(Me, ItemReference).ReferencedItem.DefinitionName, String.Empty)
                Else
                    Return _Definition.Name
                End If
            End Get
        End Property

        ''' <summary>
        ''' The walk starts at the parent, so an item is never its own descendant; only
        ''' ItemReference overrides Parent to return something other than Nothing.
        ''' </summary>
        Public Function IsDescendantOf(item As Item) As Boolean
            Dim current As Item = Me
            Do
                current = current.Parent
                If current Is item Then
                    Return True
                End If
            Loop While current IsNot Nothing

            Return False
        End Function


        ''' <summary>
        ''' True when this item, or for a reference its referenced item, is the given item, or when
        ''' any reference in this object's own References is, checked recursively.
        ''' </summary>
        Public Function IsParentOf(item As Item) As Boolean
            'reget the item
            Dim ReferencedItem As Item = If(TypeOf Me Is ItemReference, CType(Me, ItemReference).ReferencedItem, Me)


            If ReferencedItem Is item Then
                Return True
            End If

            For Each itemReference As ItemReference In Me.References.Values
                If itemReference.IsParentOf(item) Then
                    Return True
                End If
            Next
            Return False

        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            If obj Is Nothing Then
                Return False
            End If

            ' Equality uses the Id alone and accepts any Item subtype, so an ItemReference equals
            ' an Item with the same Id; GetHashCode matches this. _Id must not be Nothing.
            Return TypeOf obj Is Item AndAlso _Id.Equals(CType(obj, Item)._Id)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return _Id.GetHashCode()
        End Function

        Private Sub Item_VariableValueChanged(sender As Object, e As VariableValueChangedEventArgs)
            ' Validates the changed variable again on each value change.
            ValidateVariable(e.VariableRef)

        End Sub

    End Class

    Partial Public Class ItemReference
        Inherits Item

        ''' <summary>
        ''' The base is built with the referenced item's arguments. The loop below follows chains of
        ''' references down to the innermost plain item, so a chain A to B to C subscribes to C and
        ''' uses C's cache.
        ''' </summary>
        Friend Sub New(definition As TableItemReferenceDefinitionSection, parent As Item, referencedItem As Item, index As Integer, rowNumber As Integer, Optional ignoreItemDefinition As Boolean = False)
            MyBase.New(definition, referencedItem)
            _parent = parent
            _referencedItem = referencedItem
            'always listen to the root items notifications
            Dim current As Item = Me
            Do While current IsNot Nothing AndAlso TypeOf current Is ItemReference

                current = DirectCast(current, ItemReference).ReferencedItem

            Loop


            ' Feeds from the innermost item arrive in Item.NotifyOnNext on this object, which
            ' forwards cache changes to _documentReferences with this reference as the source.
            _referencedItemSubscription = current.Subscribe(AddressOf MyBase.NotifyOnNext)
            _referencedItemCache = current.ItemCache

            _IgnoreItemDefinition = ignoreItemDefinition
            _Index = index
            _RowNumber = rowNumber

        End Sub

        Public Overrides ReadOnly Property Index As Integer

        Public ReadOnly Property RowNumber As Integer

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
                ' Joins the referenced Id and the parent Id, e.g. item "P1" under "A7" gives
                ' "P1@@@A7"; it requires Parent to be set.
                Return String.Format("{0}@@@{1}", ReferencedItem.Id, Parent.Id)
            End Get
        End Property

        'here so that we can use with activities
        Private ReadOnly _properties As New ConcurrentDictionary(Of String, Object)(StringComparer.InvariantCultureIgnoreCase)
        ''' <summary>
        ''' Keys are case-insensitive, and Nothing is returned both for a missing name and for a
        ''' stored Nothing.
        ''' </summary>
        Public Function GetProperty(name As String) As Object


            Dim o As Object = Nothing
            _Properties.TryGetValue(name, o)
            Return o

        End Function

        Public Sub SetProperty(name As String, value As Object)

            ' Adds the value or replaces an existing one under the same name.
            _Properties.AddOrUpdate(name, Function() value, Function(key, previous) value)
        End Sub

        Public Overrides ReadOnly Property AllCacheItems As IEnumerable(Of CacheItem)
            Get
                ' Relies on the base returning a List and appends the innermost item's cache items
                ' after the base items.
                Dim items = CType(MyBase.AllCacheItems, List(Of CacheItem))
                items.AddRange(ReferencedItemCache.Items)
                Return items
            End Get
        End Property

        Default Public Overrides ReadOnly Property Variable(variableRef As String) As VariableProxy

            Get
                ' Falls back to the referenced item when neither the own source nor the internal
                ' row has the variable; for a chain of references this recurses down the chain.
                Dim var As VariableProxy = MyBase.Variable(variableRef)

                If var Is Nothing Then

                    Return ReferencedItem.Variable(variableRef)
                End If
                Return var

            End Get

        End Property

        ''' <summary>
        ''' The base already disposes the item cache and subscriptions; here the subscription to the
        ''' innermost item is also released so it stops delivering feeds to this object.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
            If _referencedItemSubscription IsNot Nothing Then
                _referencedItemSubscription.Dispose()
                _referencedItemSubscription = Nothing
            End If
            For Each sub1 In _subscriptions
                sub1.Dispose()
            Next
        End Sub

        ''' <summary>
        ''' Always goes through the referenced item, so all references to it share one total count.
        ''' </summary>
        Public Overrides Property TotalCount As Integer
            Get
                Return _referencedItem.TotalCount
            End Get
            Set(value As Integer)
                Dim oldValue As Integer = _referencedItem.TotalCount

                If (oldValue <> value) Then
                    _referencedItem.TotalCount = value
                    OnPropertyChanged(New PropertyChangedEventArgs(NameOf(TotalCount)))

                End If

            End Set
        End Property

        ''' <summary>
        ''' Re-raises the referenced item's property changes unchanged, so bindings on the reference
        ''' follow the shared item.
        ''' </summary>
        Private Sub _referencedItem_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _referencedItem.PropertyChanged
            OnPropertyChanged(e)
        End Sub

        ' we need to propagate up from the referenced item
        Private Sub _referencedItem_VariableValueChanged(sender As Object, e As VariableValueChangedEventArgs) Handles _referencedItem.VariableValueChanged

            ' Only a variable this reference also has is notified, so listeners on the reference
            ' see changes made on the referenced item.
            If HasVariable(e.VariableRef) Then
                Dim var = Me.Variable(e.VariableRef)
                var.NotifyValueChanged()
            End If
        End Sub


        Protected Overrides ReadOnly Property IItem_Definition As IItemDefinition
            Get
                ' IItem exposes the referenced item's definition rather than this reference's own.
                Return ReferencedItem.Definition
            End Get
        End Property

        Protected Overrides ReadOnly Property AssignmentDefinitions As IEnumerable(Of VariableSections.AssignVariableValueSection)
            Get
                ' Unless the item definition is ignored, the reference's own assignments come
                ' first in the Union, so when both define one for the same variable,
                ' CreateVariable picks the reference's own.
                If Not _IgnoreItemDefinition And ReferencedItem.Definition IsNot Nothing Then


                    Dim refAssignments = ReferencedItem.Definition.CachedAssignmentDefinitions

                    Return MyBase.AssignmentDefinitions.Union(refAssignments)
                End If

                Return MyBase.AssignmentDefinitions
            End Get
        End Property


        Public Overrides ReadOnly Property Root As Item
            Get
                ' Walks up Parent until it reaches an item with no parent, which is a plain item
                ' because its Parent is always Nothing.
                Dim current As Item = Me

                Do While current.Parent IsNot Nothing
                    current = current.Parent
                Loop
                Return current

            End Get
        End Property

    End Class


End Namespace
