Imports System.Collections.Concurrent
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik

    Partial Public Class Item

        Private _documentReferences As DocumentReferenceDictionary

        ''' <summary>
        ''' An item without a BOM row: it listens to the global cache and to its own empty cache.
        ''' </summary>
        Public Sub New(definition As TableItemDefinitionSection, id As String, mode As DocumentManagerMode)
            MyBase.New(mode)
            Initialize(definition, id)
            _subscriptions.Add(mode.Application.GlobalCache.Subscribe(AddressOf NotifyOnNext))
            _itemCache = New Cache()
            _subscriptions.Add(_itemCache.Subscribe(AddressOf NotifyOnNext))
            _documentReferences = mode.DocumentReferences
            mode.AddItem(Me)
        End Sub

        ''' <summary>
        ''' The item of a BOM row. Its cache falls back on the cache of the row's configuration; the
        ''' row's initial values are used when none are given.
        ''' </summary>
        Public Sub New(Optional definition As TableItemDefinitionSection = Nothing,
                       Optional id As String = Nothing,
                       Optional row As BomRow = Nothing,
                       Optional initialValues As IDictionary(Of String, Object) = Nothing,
                       Optional classificationBitmask As ClassificationBitmask? = Nothing,
                       Optional selectionInfo As ISelectionInfo = Nothing,
                       Optional parent As Item = Nothing)
            MyBase.New(row.Mode, If(initialValues, row.InitialVariableValues), classificationBitmask)
            Initialize(definition, If(id, row.Key))
            _count = row.Count
            _selectionInfo = selectionInfo
            _parent = parent

            _subscriptions.Add(row.GlobalCache.Subscribe(AddressOf NotifyOnNext))
            _itemCache = New Cache(If(row.ReferencedConfiguration Is Nothing, Nothing, row.ReferencedConfiguration.Cache), Me, _id)
            _subscriptions.Add(_itemCache.Subscribe(AddressOf NotifyOnNext))

            _documentReferences = row.Mode.DocumentReferences
            row.Mode.AddItem(Me)

            ' An item-representing definition keeps the row internal only.
            If definition Is Nothing OrElse Not definition.RepresentsItem Then _row = row
            _internalRow = row
            _subscriptions.Add(row.Subscribe(AddressOf NotifyOnNext))
        End Sub

        ''' <summary>
        ''' A copy of parent under another definition (a reference): it takes the parent's id and
        ''' row, and its cache falls back on the parent's.
        ''' </summary>
        Protected Sub New(definition As TableItemDefinitionSectionBase, parent As Item)
            MyBase.New(parent.Mode, GetInitialVars(parent))
            Initialize(definition, parent.Id)
            _row = parent.BomRow
            _internalRow = parent._internalRow
            If _row IsNot Nothing Then _subscriptions.Add(_row.GlobalCache.Subscribe(AddressOf NotifyOnNext))
            parent.Mode.AddItem(Me)
            _documentReferences = parent._documentReferences
            _itemCache = New Cache(parent.ItemCache, Me, _id)
            _subscriptions.Add(_itemCache.Subscribe(AddressOf NotifyOnNext))
        End Sub

        Private Sub Initialize(definition As TableItemDefinitionSectionBase, id As String)
            _definition = definition
            _id = id
            _subscriptions = New List(Of IDisposable)
            _references = New ConcurrentDictionary(Of String, ItemReference)
            _cahcedValidations = New Dictionary(Of String, IEnumerable(Of VariableValidationType))
            _countLock = New Object
            AddHandler VariableValueChanged, AddressOf Item_VariableValueChanged
        End Sub

        ''' <summary>
        ''' Validates one variable of the item against the validations the profile defines for it.
        ''' </summary>
        Friend Sub ValidateVariable(variableRef As String)
            If Not HasVariable(variableRef) Then Return
            Dim proxy = Variable(variableRef)
            If proxy IsNot Nothing Then proxy.Validate(GetValidationTypes(variableRef))
        End Sub

    End Class

End Namespace
