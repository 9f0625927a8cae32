' Wraps a bill-of-materials row as an item that acts as a variable source. Variable lookups try
' the item's own variables first, then fall back to those of its BOM row. Counts, quantities and
' validation types feed property-change events and cached queries. When the instance is an
' ItemReference, most count, quantity and flag properties are read from and written to the
' referenced item, so a shared item and all references to it show the same figures. Tree questions
' (parent, descendant, child rows) are answered by walking Parent links or the References
' dictionary.
Imports SolbeLia.ObveVik.Profile
Imports SolbeLia.ObveVik.Activities
Imports System.ComponentModel
Imports System.Collections.Concurrent

Namespace SolbeLia.ObveVik
Partial Public Class Item
    Inherits VariableSource
    Implements Api.IItem

#Region "Events"

    ''' <summary>
    ''' Typed accessor for the stored definition; RepresentsItem and the IsUsingCustom… checks
    ''' downcast it to TableItemDefinitionSection.
    ''' </summary>
    Friend ReadOnly Property Definition As TableItemDefinitionSectionBase
        Get
            Return _definition
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Returns Nothing, not an empty dictionary, when the item has no internal row, so callers must
    ''' handle a null result.
    ''' </summary>
    Private Shared Function GetInitialVars(ByVal item As Item) As IDictionary(Of String, Object)
        If item.InternalBomRow Is Nothing Then
            Return Nothing
        Else
            Return item.InternalBomRow.InitialVariableValues
        End If
    End Function

End Class

#Region "Implementations"

Partial Public Class Item

    ''' <summary>
    ''' Every variable change re-runs validation for that one variable, using the types that
    ''' GetValidationTypes resolves and caches.
    ''' </summary>
    Private Sub Item_VariableValueChanged(sender As Object, e As VariableValueChangedEventArgs) Handles Me.VariableValueChanged
        ValidateVariable(e.VariableRef)
    End Sub

    ''' <summary>
    ''' Maps a variable reference to the validation types found for it, filled lazily by
    ''' GetValidationTypes.
    ''' </summary>
    Private _cahcedValidations As New Dictionary(Of String, IEnumerable(Of VariableValidationType))

    ''' <summary>
    ''' Uses InternalBomRow, which an ItemReference can redirect to a row given at construction.
    ''' </summary>
    Public Overrides ReadOnly Property IsRoot() As Boolean
        Get
            Return Me.InternalBomRow.IsRoot
        End Get
    End Property


    Private ReadOnly Property IItem_Definition() As Api.IItemDefinition Implements Api.IItem.Definition
        Get
            Return _definition
        End Get
    End Property

    Public ReadOnly Property SelectionType() As Interfaces.Cad.SelectionType
        Get
            Return _selectionType
        End Get
    End Property

    ''' <summary>
    ''' Without a definition, the item counts as representing an item only when it has no BomRow.
    ''' With a definition that is not a table item definition, the result is always False.
    ''' </summary>
    Public ReadOnly Property RepresentsItem() As Boolean
        Get
            If Definition Is Nothing Then Return Me.BomRow Is Nothing

            Dim tableDefinition = TryCast(Definition, TableItemDefinitionSection)
            If tableDefinition Is Nothing Then Return False

            Return tableDefinition.RepresentsItem
        End Get
    End Property

    ''' <summary>
    ''' True when the internal row's component is shown expanded, meaning its children are lifted to
    ''' this item's level.
    ''' </summary>
    Public ReadOnly Property PromoteChildren() As Boolean
        Get
            Return Me.InternalBomRow.ComponentDisplayState =
                Interfaces.Cad.ComponentDisplayState.Expanded
        End Get
    End Property

    Protected Overrides Sub OnPropertyChanged(e As PropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

    End Sub

    Protected Overrides ReadOnly Property ISelection_Parent As Interfaces.Cad.ISelection
        Get
            Return Me.Parent
        End Get
    End Property

    Private ReadOnly Property IItem_Parent As Api.IItem Implements Api.IItem.Parent
        Get
            Return Me.Parent
        End Get
    End Property

    ''' <summary>
    ''' Reads the _internalRow field directly, so an ItemReference's InternalBomRow override does
    ''' not affect what the API returns here.
    ''' </summary>
    Private ReadOnly Property IItem_InternalBomRow As Api.IBomRow Implements Api.IItem.BomRow
        Get
            Return _internalRow
        End Get
    End Property

    ''' <summary>
    ''' A reference reads the flag from its referenced item. Setting the flag on a reference updates
    ''' both the referenced item and the reference's own field.
    ''' </summary>
    Public Property IsAuxiliary As Boolean
        Get
            If TypeOf Me Is ItemReference Then
                Return DirectCast(Me, ItemReference).ReferencedItem.IsAuxiliary
            Else
                Return _isAuxiliary
            End If
        End Get
        Set(ByVal value As Boolean)
            If TypeOf Me Is ItemReference Then
                DirectCast(Me, ItemReference).ReferencedItem.IsAuxiliary = value
            End If

            _isAuxiliary = value
        End Set
    End Property

    ''' <summary>
    ''' Returns an empty path rather than Nothing when no row is attached. ISelection_Name does the
    ''' same.
    ''' </summary>
    Protected Overrides ReadOnly Property ISelection_FullPath() As String
        Get
            If InternalBomRow Is Nothing Then Return String.Empty Else Return InternalBomRow.FullPath
        End Get
    End Property

    Protected Overrides ReadOnly Property ISelection_Name() As String
        Get
            If InternalBomRow Is Nothing Then Return String.Empty Else Return DirectCast(InternalBomRow, Interfaces.Cad.ISelection).Name
        End Get
    End Property

    ''' <summary>
    ''' Falls back to Undefined when there is no public BomRow.
    ''' </summary>
    Protected Overrides Function ResolveStaticClassificationBitmask() As Interfaces.Cad.ClassificationBitmask

        If BomRow IsNot Nothing Then Return BomRow.Classification
        Return Interfaces.Cad.ClassificationBitmask.Undefined
    End Function

    Public Overrides ReadOnly Property DocumentType() As Interfaces.Cad.DocumentType Implements Api.IItem.DocumentType
        Get
            Return _internalRow.DocumentType
        End Get
    End Property

    ''' <summary>
    ''' Exposes the item itself as the API's variable dictionary.
    ''' </summary>
    Private ReadOnly Property Variables() As System.Collections.IDictionary Implements Api.IItem.Variables
        Get
            Return Me
        End Get
    End Property


#Region "Properties"

    ''' <summary>
    ''' Lock object guarding reads and writes of _count.
    ''' </summary>
    ReadOnly _countLock As New Object
    ''' <summary>
    ''' Changing Count also raises Quantity, because Quantity is derived from _count.
    ''' </summary>
    Public Overloads Property Count() As Integer
        Get
            SyncLock _countLock
                Return _count
            End SyncLock
        End Get
        Set(ByVal value As Integer)
            If _count <> value Then
                SyncLock _countLock
                    _count = value
                End SyncLock
                OnPropertyChanged(New PropertyChangedEventArgs("Count"))
                OnPropertyChanged(New PropertyChangedEventArgs("Quantity"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Derived value. With _count 3 and QuantityPerItem 2.5, Quantity is 7.5. QuantityPerItem may
    ''' come from the referenced item when this is a reference.
    ''' </summary>
    Public ReadOnly Overloads Property Quantity() As Double Implements Api.IItem.Quantity
        Get
            Return _count * Me.QuantityPerItem
        End Get
    End Property

    Public Overridable ReadOnly Property Index As Integer Implements Api.IItem.Index
        Get
            Return _index
        End Get
    End Property

    ''' <summary>
    ''' Changes the index without raising PropertyChanged.
    ''' </summary>
    Friend Sub SetIndex(ByVal newIndex As Integer)
        _index = newIndex
    End Sub

    ''' <summary>
    ''' On a reference, both get and set go to the referenced item. Change notification is raised on
    ''' the reference as well, so listeners bound to either object see the update. Nothing is raised
    ''' when the value is unchanged.
    ''' </summary>
    Public Overridable Property TotalCount() As Integer
        Get
            If TypeOf Me Is ItemReference Then
                Return DirectCast(Me, ItemReference).ReferencedItem.TotalCount
            Else
                Return _totalCount
            End If
        End Get
        Set(ByVal value As Integer)
            If TypeOf Me Is ItemReference Then
                If DirectCast(Me, ItemReference).ReferencedItem.TotalCount <> value Then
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

    ''' <summary>
    ''' Same delegation and notification pattern as TotalCount.
    ''' </summary>
    Public Overridable Property MultipliedTotalCount() As Integer
        Get
            If TypeOf Me Is ItemReference Then
                Return DirectCast(Me, ItemReference).ReferencedItem.MultipliedTotalCount
            Else
                Return _multipliedTotalCount
            End If
        End Get
        Set(ByVal value As Integer)
            If TypeOf Me Is ItemReference Then
                If DirectCast(Me, ItemReference).ReferencedItem.MultipliedTotalCount <> value Then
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

    Private ReadOnly Property ITotalCount() As Integer Implements Api.IItem.TotalCount
        Get
            Return Me.TotalCount
        End Get
    End Property



    Private ReadOnly Property ICount() As Integer Implements Api.IItem.Count
        Get
            Return Count
        End Get
    End Property

    ''' <summary>
    ''' A reference falls back to the referenced item's value only while its own value is 0. For
    ''' example, own 0 and referenced 4 gives 4, while own 2 gives 2.
    ''' </summary>
    Public Property QuantityPerItem() As Double
        Get
            If TypeOf Me Is ItemReference Then
                If _quantityPerItem = 0 Then
                    Return DirectCast(Me, ItemReference).ReferencedItem.QuantityPerItem
                Else
                    Return _quantityPerItem
                End If
            Else
                Return _quantityPerItem
            End If
        End Get
        Set(ByVal value As Double)
            If False And TypeOf Me Is ItemReference Then
                Dim ownCount = _quantityPerItem
                If DirectCast(Me, ItemReference).ReferencedItem.QuantityPerItem <> value Then
                    DirectCast(Me, ItemReference).ReferencedItem.QuantityPerItem = value
                    OnPropertyChanged(New PropertyChangedEventArgs("QuantityPerItem"))
                    OnPropertyChanged(New PropertyChangedEventArgs("Quantity"))
                End If
            Else
                If _quantityPerItem <> value Then
                    _quantityPerItem = value
                    OnPropertyChanged(New PropertyChangedEventArgs("QuantityPerItem"))
                    OnPropertyChanged(New PropertyChangedEventArgs("Quantity"))
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Null when there is no internal row. Otherwise it is the row's BOM quantity.
    ''' </summary>
    Public ReadOnly Property UnitOfMeasure() As Double?
        Get
            If _internalRow Is Nothing Then
                Return Nothing
            Else
                Return _internalRow.BomQuantity
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same delegation and notification pattern as TotalCount, but for a Double.
    ''' </summary>
    Public Property TotalQuantity() As Double
        Get
            If TypeOf Me Is ItemReference Then
                Return DirectCast(Me, ItemReference).ReferencedItem.TotalQuantity
            Else
                Return _totalQuantity
            End If
        End Get
        Set(ByVal value As Double)
            If TypeOf Me Is ItemReference Then
                If DirectCast(Me, ItemReference).ReferencedItem.TotalQuantity <> value Then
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

    Private ReadOnly Property ITotalQuantity() As Double Implements Api.IItem.TotalQuantity
        Get
            Return TotalQuantity
        End Get
    End Property

    Public Property Position() As Integer
        Get
            Return _position
        End Get
        Set(ByVal value As Integer)
            If _position <> value Then
                _position = value
                OnPropertyChanged(New PropertyChangedEventArgs("Position"))
            End If
        End Set
    End Property

    Private ReadOnly Property IPosition() As Integer Implements Api.IItem.Position
        Get
            Return _position
        End Get
    End Property

    Public Overrides Property ValueSource() As Api.VariableValueSource
        Get
            Return _variableValueSource
        End Get
        Set(value As Api.VariableValueSource)
            _variableValueSource = value
        End Set
    End Property

    Public Shadows ReadOnly Property Id() As String
        Get
            Return _id
        End Get
    End Property

    ''' <summary>
    ''' Child references keyed by string. ChildItems resolves them to the items they point at.
    ''' </summary>
    Public ReadOnly Property References() As ConcurrentDictionary(Of String, ItemReference)
        Get
            Return _references
        End Get
    End Property

    ''' <summary>
    ''' Projects each reference to its referenced item. The order follows the ConcurrentDictionary's
    ''' enumeration.
    ''' </summary>
    Public Overridable ReadOnly Property ChildItems() As IEnumerable(Of Api.IItem) Implements Api.IItem.ChildItems
        Get
            Return _references.Values.Select(Function(r) r.ReferencedItem)
        End Get
    End Property

    ''' <summary>
    ''' Public row, held in _row, which is a separate field from the _internalRow behind
    ''' InternalBomRow.
    ''' </summary>
    Public ReadOnly Property BomRow() As BomRow
        Get
            Return _row
        End Get
    End Property

    Friend Overridable ReadOnly Property InternalBomRow() As BomRow
        Get
            Return _internalRow
        End Get
    End Property

    ''' <summary>
    ''' A row's level plus LevelOffset. For example, row level 2 with offset 1 gives 3. With no
    ''' BomRow the result is 0 and the offset is ignored.
    ''' </summary>
    Public ReadOnly Property Level As Integer Implements Api.IItem.Level
        Get
            If BomRow Is Nothing Then Return 0
            Return BomRow.Level + LevelOffset
        End Get
    End Property

    Property LevelOffset As Integer Implements Api.IItem.LevelOffset

    ''' <summary>
    ''' Cache for retrieved collections etc. 
    ''' </summary>
    Public ReadOnly Property ItemCache() As Cache
        Get
            Return _itemCache
        End Get
    End Property

    ''' <summary>
    ''' A plain item returns its own cache. ItemReference overrides this with the cache of the end
    ''' item of its reference chain.
    ''' </summary>
    Public Overridable ReadOnly Property ReferencedItemCache() As Cache
        Get
            Return _itemCache
        End Get
    End Property
#End Region

#Region "Overrides"

    ''' <summary>
    ''' Comes from _internalRow, whereas ReferencedDocument below comes from BomRow.
    ''' </summary>
    Private ReadOnly Property Document() As Api.IDocument Implements Api.IItem.Document
        Get
            Return Me._internalRow.ReferencedDocument
        End Get
    End Property

    ''' <summary>
    ''' Starts with the item's own cache. When a BomRow exists, it adds the referenced document's
    ''' cache, the referenced configuration's cache and every configuration cache. Union drops
    ''' duplicate cache items.
    ''' </summary>
    Public Overrides ReadOnly Property AllCacheItems() As System.Collections.Generic.IEnumerable(Of CacheItem)
        Get
            Dim allItems = Me.ItemCache.Items
            If Me.BomRow IsNot Nothing Then

                allItems = allItems.Union(BomRow.ReferencedDocument.Cache.Items)

                allItems = allItems.Union(BomRow.ReferencedConfiguration.Cache.Items)

                allItems = allItems.Union(BomRow.AllConfigurationsCaches.SelectMany(Function(c) c.Items))
            End If

            Return allItems
        End Get
    End Property

    ''' <summary>
    ''' An empty array when there is no definition, so CreateVariable then always builds a plain
    ''' ItemVariableProxy.
    ''' </summary>
    Protected Overridable Overloads ReadOnly Property AssignmentDefinitions As IEnumerable(Of AssignVariableValueSection)
        Get
            If _definition Is Nothing Then Return {}
            Return _definition.CachedAssignmentDefinitions
        End Get
    End Property

    ''' <summary>
    ''' Own variables win. Only when the base lookup returns Nothing is the internal row asked, if
    ''' there is one.
    ''' </summary>
    Default Public Overrides ReadOnly Property Variable(ByVal variableRef As String) As VariableProxy
        Get
            Dim result = MyBase.Variable(variableRef)

            If result Is Nothing Then
                If _internalRow IsNot Nothing Then
                    result = _internalRow.Variable(variableRef)
                End If
            End If

            Return result
        End Get
    End Property

    ''' <summary>
    ''' The first assignment whose variable id matches decides the proxy type, checked in this
    ''' order: lookup table, non-empty expression, no source variable (plain), writable source,
    ''' read-only source. For example, an assignment with both a lookup table and an expression
    ''' yields a LookupVariableProxy. With no matching assignment the result is a plain
    ''' ItemVariableProxy.
    ''' </summary>
    Protected Overrides Function CreateVariable(definition As VariableSection, initialValue As String) As VariableProxy
        Dim row = InternalBomRow

        For Each assignment In AssignmentDefinitions
            If assignment.Variable.Id = definition.Id Then
                If assignment.LookupTable IsNot Nothing Then
                    Return New LookupVariableProxy(Me, assignment, row, initialValue)
                ElseIf Not String.IsNullOrEmpty(assignment.Expression) Then
                    Return New ExpressionVariableProxy(Me, assignment, row, initialValue)
                ElseIf assignment.SourceVariable Is Nothing Then
                    Return New ItemVariableProxy(Me, definition, initialValue)
                ElseIf assignment.WriteToSourceVariable Then
                    Return New AssignmentVariableProxy(Me, assignment, row, initialValue)
                Else
                    Return New ReadonlyAssignmentVariableProxy(Me, assignment, row, initialValue)
                End If
            End If
        Next

        Return New ItemVariableProxy(Me, definition, initialValue)
    End Function

    ''' <summary>
    ''' The base types are always included. Extra types come from the validation sections of the
    ''' ItemTableSection that owns the definition, filtered by variable id. A reference uses its
    ''' referenced item's definition.
    ''' </summary>
    Friend Overrides Function GetValidationTypes(variableRef As String) As IEnumerable(Of VariableValidationType)
        Dim baseTypes = MyBase.GetValidationTypes(variableRef)
        Dim types As IEnumerable(Of VariableValidationType)

        If _cahcedValidations.ContainsKey(variableRef) Then
            types = _cahcedValidations(variableRef)
        Else
            Dim itemDefinition = _definition
            If TypeOf Me Is ItemReference Then
                itemDefinition = DirectCast(Me, ItemReference).ReferencedItem._definition
            End If

            ' Returns without caching when there is no definition, so the lookup is tried again on
            ' the next call.
            If itemDefinition Is Nothing Then Return baseTypes

            ' Cached as a deferred LINQ query, so the sections are re-filtered each time the
            ' result is enumerated.
            types = itemDefinition.FindParent(Of ItemTableSection)().Validations _
                .FindChildren(Of VariableValidationSection)(Nothing) _
                .Where(Function(v) v.Variable IsNot Nothing AndAlso v.Variable.Id = variableRef) _
                .Select(Function(v) v.Type)

            _cahcedValidations(variableRef) = types
        End If

        ' Union removes types that appear in both the base and the definition sets.
        Return baseTypes.Union(types)
    End Function

#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' Base disposal runs first, then the parent link is cleared, the cache is disposed and
    ''' dropped, and each subscription is disposed before the list is cleared.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)

        Me._parent = Nothing

        If Me._itemCache IsNot Nothing Then
            Me._itemCache.Dispose()
            Me._itemCache = Nothing
        End If

        For Each s In _subscriptions
            s.Dispose()
        Next

        _subscriptions.Clear()

    End Sub

    ''' <summary>
    ''' Besides the base handling, cache-value changes are passed to _documentReferences together
    ''' with this item.
    ''' </summary>
    Protected Overrides Sub NotifyOnNext(value As Library.FeedBase)
        MyBase.NotifyOnNext(value)

        Dim changedFeed = TryCast(value, CacheItemValueChangedFeed)
        If changedFeed IsNot Nothing Then
            Me._documentReferences.NotifyCacheItemChanged(Me, changedFeed)
        End If

    End Sub

    ''' <summary>
    ''' Type name followed by the id, for example "Item 42".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.GetType().Name & " " & Me._id
    End Function

#End Region

#Region "Public Methods"

    Public Overrides ReadOnly Property ReferencedDocument() As DocumentReference
        Get
            If BomRow Is Nothing Then Return Nothing Else Return BomRow.ReferencedDocument
        End Get
    End Property

    Public Overrides ReadOnly Property ReferencedConfiguration() As DocumentReference
        Get
            If BomRow Is Nothing Then Return Nothing Else Return BomRow.ReferencedConfiguration
        End Get
    End Property


    ''' <summary>
    ''' A plain item is its own root. ItemReference overrides this to walk up its Parent links.
    ''' </summary>
    Public Overridable ReadOnly Property Root() As Item
        Get
            Return Me
        End Get
    End Property

    Public Overridable Property IsDummy As Boolean
        Get
            Return _isDummy
        End Get
        Set(value As Boolean)
            _isDummy = value
        End Set
    End Property

    Public Overridable ReadOnly Property SelectionInfo() As Interfaces.Cad.ISelectionInfo
        Get
            Return _selectionInfo
        End Get
    End Property

    Public Overridable ReadOnly Property Parent() As Item
        Get
            Return Me._parent
        End Get
    End Property

    ''' <summary>
    ''' Falls back to the referenced item's definition name for a reference with no definition.
    ''' Otherwise it returns an empty string when there is no definition.
    ''' </summary>
    Public ReadOnly Property DefinitionName() As String
        Get
            If _definition Is Nothing Then
                If TypeOf Me Is ItemReference Then
                    Return DirectCast(Me, ItemReference).ReferencedItem.DefinitionName
                Else
                    Return String.Empty
                End If
            Else
                Return _definition.Name
            End If
        End Get
    End Property

    ''' <summary>
    ''' This and the next two checks return False whenever the definition is not a
    ''' TableItemDefinitionSection.
    ''' </summary>
    Public ReadOnly Property IsUsingCustomParentId() As Boolean
        Get
            If Not TypeOf Definition Is TableItemDefinitionSection Then Return False
            Return Not String.IsNullOrEmpty(DirectCast(Definition, TableItemDefinitionSection).ParentIdExpression)
        End Get
    End Property

    Public ReadOnly Property IsUsingCustomId() As Boolean
        Get
            If Not TypeOf Definition Is TableItemDefinitionSection Then Return False
            Return Not String.IsNullOrEmpty(DirectCast(Definition, TableItemDefinitionSection).ItemIdExpression)
        End Get
    End Property

    Public ReadOnly Property IsImplicitChild() As Boolean
        Get
            If Not TypeOf Definition Is TableItemDefinitionSection Then Return False
            Return DirectCast(Definition, TableItemDefinitionSection).TreatAsChildItem
        End Get
    End Property

    ''' <summary>
    ''' The walk starts at this item's parent, so an item does not count as its own descendant.
    ''' </summary>
    Public Function IsDescendantOf(item As Item) As Boolean
        Dim p = Me

        While p IsNot Nothing
            p = p.Parent
            If p Is item Then Return True
        End While

        Return False
    End Function

    ''' <summary>
    ''' A reference is first resolved to its referenced item, and an item counts as a parent of
    ''' itself. The search then recurses through this instance's own References.
    ''' </summary>
    Public Function IsParentOf(item As Item) As Boolean
        Dim p = Me
        If TypeOf Me Is ItemReference Then
            p = DirectCast(Me, ItemReference).ReferencedItem
        End If

        If p Is item Then Return True

        For Each c In References.Values
            If c.IsParentOf(item) Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' When this item has no selection info, only ids are compared. When it has selection info, the
    ''' other item must also have selection info with the same name, besides an equal id.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing Then Return False
        If TypeOf obj Is Item Then
            With DirectCast(obj, Item)
                If _selectionInfo Is Nothing Then
                    Return _id.Equals(._id)
                Else
                    Return ._selectionInfo IsNot Nothing AndAlso _id.Equals(._id) AndAlso _selectionInfo.Name.Equals(._selectionInfo.Name)
                End If

            End With
        Else
            Return False
        End If

    End Function

    Public Overrides Function GetHashCode() As Integer
        If _selectionInfo Is Nothing Then
            Return _id.GetHashCode()
        Else
            ' Uses the id only, since items with equal ids may differ in selection info.
            Return _id.GetHashCode()
        End If
    End Function

    ''' <summary>
    ''' Returns the given row's children, except that a table definition without a classification,
    ''' or one marked as a top-level auxiliary item, yields no candidates.
    ''' </summary>
    Friend Function GetPotentialChildRows(parentRow As BomRow) As IEnumerable(Of BomRow)

        Dim tableDefinition = TryCast(Me.Definition, TableItemDefinitionSection)

        ' Without a table definition, every child of the parent row is a candidate.
        If tableDefinition Is Nothing Then Return parentRow.Children

        If tableDefinition.Classification Is Nothing Then

            Return {}
        End If

        If tableDefinition.IsTopLevelAuxiliaryItem Then

            Return {}
        End If

        Return parentRow.Children
    End Function
#End Region

End Class
#End Region
End Namespace
