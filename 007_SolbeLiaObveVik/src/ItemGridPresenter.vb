' Builds and maintains a grid of item rows and their references, and summarises the validation
' state of their variables. Items are cached in a concurrent dictionary keyed by id, and sometimes
' also by BOM row key; ItemRowMap links each item or reference to the presenter that shows it.
' CreateItem and CreateItemReference fill both maps and the grid. RemoveItem, ClearItems and
' Dispose empty them again. UpdateErrorCount must run after validation changes: it rebuilds the
' error, warning and info sets that ErrorSummaries, TotalErrors and the Has* properties read,
' updates the export and context-menu commands, and raises change notifications for all of them.
Option Explicit On
Imports System.ComponentModel
Imports System.Windows.Media
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Library
Imports SolbeLia.Library.Settings
Imports SolbeLia.Interfaces.Cad

Imports <xmlns:app="urn:SolbeLia-schemas-ObveVik-application">

Namespace SolbeLia.ObveVik
  Public Class ItemGridPresenter
    Inherits TableViewGridPresenter
    Implements IItemTable

    Friend Sub New(mode As DocumentManagerMode)
      MyBase.New(mode)
    End Sub

    Public Overrides ReadOnly Property SelectFirstRow As Boolean
      Get
        Return _tableDefinition.SelectFirstRow
      End Get
    End Property

    ''' <summary>
    ''' Errors that belong to no variable. ErrorSummaries adds them after the per-variable lines.
    ''' TotalErrors and TotalWarnings count them through IsError and IsWarning.
    ''' </summary>
    Public Property GeneralErrors As New List(Of ItemGridErrorPresenter)

#Region "Validation"

    ''' <summary>
    ''' This only disables the export commands, and only when the grid has no items. They are
    ''' enabled again in UpdateErrorCount.
    ''' </summary>
    Protected Sub UpdateExportCommandState()
      If Items Is Nothing OrElse Items.Count = 0 Then
        For Each ec In ExportCommands
          ec.CanExecute = False
        Next
      End If
    End Sub

    Protected Sub UpdateErrorCount()
      ' The list is materialized once, but the three filters below stay deferred queries over it,
      ' so each Count call filters it again. ValidationLevel is tested as bit flags, so a variable
      ' flagged both Error and Warning lands in both sets.
      Dim allVars = EnumerateItems.SelectMany(Function(ip) DirectCast(ip, ItemItemPresenter).InvalidVariables).ToList
      _errors = allVars.Where(Function(vp) (vp.ValidationLevel And ValidationLevel.Error) > 0)
      _warnings = allVars.Where(Function(vp) (vp.ValidationLevel And ValidationLevel.Warning) > 0)
      _infos = allVars.Where(Function(vp) (vp.ValidationLevel And ValidationLevel.Information) > 0)
      ' When errors exist, only commands that opt in through DisableOnError are disabled. When
      ' there are none, every export command and every ExecuteCommandCommand is enabled, whatever
      ' its DisableOnError setting.
      If Me.TotalErrors > 0 Then
        For Each ec In ExportCommands
          If ec.ExportSection.DisableOnError Then
            ec.CanExecute = False
          End If
        Next
        For Each cc In ContextMenuCommands
          Dim ecc = TryCast(cc, ExecuteCommandCommand)
          If ecc IsNot Nothing Then
            If ecc.DisableOnError Then
              cc.CanExecute = False
            End If
          End If
        Next
      Else
        For Each ec In ExportCommands
          ec.CanExecute = True
        Next
        For Each cc In ContextMenuCommands
          Dim ecc = TryCast(cc, ExecuteCommandCommand)
          If ecc IsNot Nothing Then
            cc.CanExecute = True
          End If
        Next
      End If
      ' Raises notifications for every derived property, because none of them stores its own
      ' value; each is recomputed from _errors, _warnings, _infos and GeneralErrors.
      OnPropertyChanged(New PropertyChangedEventArgs("ErrorVariables"))
      OnPropertyChanged(New PropertyChangedEventArgs("TotalErrors"))
      OnPropertyChanged(New PropertyChangedEventArgs("HasErrors"))
      OnPropertyChanged(New PropertyChangedEventArgs("TotalWarnings"))
      OnPropertyChanged(New PropertyChangedEventArgs("ErrorSummaries"))
      OnPropertyChanged(New PropertyChangedEventArgs("HasWarnings"))
      OnPropertyChanged(New PropertyChangedEventArgs("WarningVariables"))
      OnPropertyChanged(New PropertyChangedEventArgs("HasInfos"))
      OnPropertyChanged(New PropertyChangedEventArgs("InfoVariables"))
    End Sub

    Public ReadOnly Property HasErrors As Boolean
      Get
        Return Me.TotalErrors > 0
      End Get
    End Property

    ''' <summary>
    ''' A single list that is reused. Each read of ErrorSummaries clears and refills it, so callers
    ''' always get this same instance.
    ''' </summary>
    Private ReadOnly _errorSummaries As New List(Of ItemGridErrorPresenter)
    ''' <summary>
    ''' Adds one line per distinct variable name, errors first and then warnings, and then the
    ''' general errors. For example, two errors on "Width" and one on "Height" give "Variable
    ''' 'Width' has 2 errors..." and "Variable 'Height' has 1 errors...".
    ''' </summary>
    Public ReadOnly Property ErrorSummaries As IEnumerable(Of ItemGridErrorPresenter)
      Get
        _errorSummaries.Clear()
        If _errors IsNot Nothing Then
          ' Variables are grouped by Name only. Several invalid variables with the same name,
          ' possibly on different rows, are added into one count.
          Dim varNames As New Dictionary(Of String, Integer)
          For Each v In _errors
            Dim key = v.Name
            If Not varNames.ContainsKey(key) Then
              varNames.Add(key, 1)
            Else
              varNames(key) += 1
            End If
          Next
          For Each varName In varNames.Keys
            Dim msg = $"Variable '{varName}' has {varNames(varName)} errors. See variable column for details."
            Dim ge As New ItemGridErrorPresenter With {.Level = ValidationLevel.Error, .Message = msg}
            _errorSummaries.Add(ge)
          Next
        End If
        If _warnings IsNot Nothing Then
          Dim varNames As New Dictionary(Of String, Integer)
          For Each v In _warnings
            Dim key = v.Name
            If Not varNames.ContainsKey(key) Then
              varNames.Add(key, 1)
            Else
              varNames(key) += 1
            End If
          Next
          For Each varName In varNames.Keys
            Dim msg = $"Variable '{varName}' has {varNames(varName)} warnings. See variable column for details."
            Dim ge As New ItemGridErrorPresenter With {.Level = ValidationLevel.Warning, .Message = msg}
            _errorSummaries.Add(ge)
          Next
        End If
        For Each ge In Me.GeneralErrors
          _errorSummaries.Add(ge)
        Next
        Return _errorSummaries
      End Get
    End Property

    ''' <summary>
    ''' Counts one for each error-flagged variable plus one for each general error with IsError.
    ''' Before the first UpdateErrorCount, _errors is Nothing and only general errors are counted.
    ''' </summary>
    Public ReadOnly Property TotalErrors As Integer
      Get
        Dim generalErrorCount = Me.GeneralErrors.Where(Function(ge) ge.IsError).Count
        If _errors Is Nothing Then Return generalErrorCount
        Return _errors.Count + generalErrorCount
      End Get
    End Property

    Public ReadOnly Property TotalWarnings As Integer
      Get
        Dim generalWarningCount = Me.GeneralErrors.Where(Function(ge) ge.IsWarning).Count
        If _warnings Is Nothing Then Return generalWarningCount
        Return _warnings.Count + generalWarningCount
      End Get
    End Property

    Public ReadOnly Property ErrorVariables As IEnumerable(Of VariableProxy)
      Get
        Return _errors
      End Get
    End Property

    Private _errors As IEnumerable(Of VariableProxy)
    Public ReadOnly Property HasWarnings As Boolean
      Get
        Return Me.TotalWarnings > 0
      End Get
    End Property

    Public ReadOnly Property WarningVariables As IEnumerable(Of VariableProxy)
      Get
        Return _warnings
      End Get
    End Property

    Private _warnings As IEnumerable(Of VariableProxy)
    ''' <summary>
    ''' Unlike errors and warnings, general errors are not counted here; only info-flagged variables
    ''' are.
    ''' </summary>
    Public ReadOnly Property HasInfos As Boolean
      Get
        If _infos Is Nothing Then Return False
        Return _infos.Count > 0
      End Get
    End Property

    Public ReadOnly Property InfoVariables As IEnumerable(Of VariableProxy)
      Get
        Return _infos
      End Get
    End Property

    Private _infos As IEnumerable(Of VariableProxy)

#End Region

#Region "Construction"

    ''' <summary>
    ''' Released and set to Nothing in Dispose.
    ''' </summary>
    Private _throttledValidationSubscription As IDisposable

#End Region

#Region "Definition"

    ''' <summary>
    ''' Factory for the root BOM row. CreateRootRow calls it on each use, so each call may yield a
    ''' new row object.
    ''' </summary>
    Private _createRootRow As Func(Of BomRow)

    Protected Function CreateRootRow() As BomRow
      Return _createRootRow.Invoke
    End Function

#End Region

    Private _tableDefinition As ItemTableSection

#Region "Items"

    Public Overrides ReadOnly Property ExpandAllNodesByDefault As Boolean
      Get
        Return Me._tableDefinition.ExpandItemsByDefault
      End Get
    End Property

    ''' <summary>
    ''' Keyed by item id. CreateItem can also store the same item under a BOM row key, so one item
    ''' may appear under two keys.
    ''' </summary>
    Private ReadOnly _items As New Concurrent.ConcurrentDictionary(Of String, Item)
    ''' <summary>
    ''' Maps both plain items and item references to their row presenters. The auto-property's
    ''' backing field is _itemRowMap, which other members use directly.
    ''' </summary>
    Friend ReadOnly Property ItemRowMap As Concurrent.ConcurrentDictionary(Of Item, ItemItemPresenter) = New Concurrent.ConcurrentDictionary(Of Item, ItemItemPresenter)

    ''' <summary>
    ''' Starts from every cached item (the HashSet removes duplicates from aliased keys) and removes
    ''' every item that another item references. Only items that have a presenter are kept. With A→B
    ''' and B→C, only A is returned.
    ''' </summary>
    Public Overridable Function ResolveRootItems() As IEnumerable(Of Item)
      Dim allItems = New HashSet(Of Item)(_items.Values)
      For Each i In _items.Values
        For Each ref In i.References
          If allItems.Contains(ref.Value.ReferencedItem) Then
            allItems.Remove(ref.Value.ReferencedItem)
          End If
        Next
      Next
      Return (From i In allItems Where ItemRowMap.ContainsKey(i))
    End Function

    ''' <summary>
    ''' Returns Nothing for an unknown id instead of throwing.
    ''' </summary>
    Public Function GetItem(id As String) As Item
      If _items.ContainsKey(id) Then
        Return _items.Item(id)
      End If
      Return Nothing
    End Function

    ''' <summary>
    ''' An item already cached under its id is returned as it is, and no new presenter is made. A
    ''' new item gets a top-level row with a white background.
    ''' </summary>
    Public Function CreateItem(item As Item) As Item
      If _items.ContainsKey(item.Id) Then Return _items.Item(item.Id)
      _items.Item(item.Id) = item
      Dim ip As New ItemItemPresenter(Me, Nothing, 0, item, Brushes.White)
      ItemRowMap.Item(item) = ip
      DoEvents()
      Return item
    End Function

    Public Function CreateItem(id As String, row As BomRow, Optional createItemPresenter As Boolean = False) As Item
      Return CreateItem(Nothing, id, row, createItemPresenter:=createItemPresenter)
    End Function

    ''' <summary>
    ''' GetOrAdd runs the factory only when the id is new. rowBackground is set only inside the
    ''' factory, so for an existing item it stays white. That white background is used if
    ''' createItemPresenter rebuilds the row.
    ''' </summary>
    Public Function CreateItem(definition As TableItemDefinitionSection,
                               id As String, row As BomRow,
                               Optional isDummy As Boolean = False,
                               Optional createItemPresenter As Boolean = False,
                               Optional isAuxiliary As Boolean = False,
                               Optional logger As Interfaces.Application.ILogger = Nothing) As Item
      If logger Is Nothing Then
        logger = Mode.Application
      End If
      Dim rowBackground As Brush = Brushes.White
      ' ConcurrentDictionary.GetOrAdd may run this factory more than once under concurrent calls,
      ' but only one resulting item is stored.
      Dim item = _items.GetOrAdd(id, Function(key As String)
                                       logger.LogInformation("**Creating item for " & If(row?.Key, "no BomRow"))
                                       Dim mapper As Func(Of IDictionary(Of String, Object), IDictionary(Of String, Object)) = Nothing
                                       If definition IsNot Nothing Then
                                         mapper = definition.CreateVariableMapper
                                       End If
                                       Dim i As Item
                                       If row Is Nothing Then
                                         i = New Item(definition, id, Me.Mode)
                                       Else
                                         ' Variable mapping needs both a definition and initial
                                         ' values on the row. The new item is put under the key
                                         ' "item" in the values before the mapper runs, so mapping
                                         ' expressions can refer to it.
                                         Dim values = row.InitialVariableValues
                                         i = New Item(definition, id, row, Nothing, Nothing, Nothing)
                                         If values IsNot Nothing AndAlso mapper IsNot Nothing Then
                                           Dim mappedVariables As IDictionary(Of String, Object) = Nothing
                                           If values IsNot Nothing Then
                                             values.Item("item") = i
                                             mappedVariables = mapper.Invoke(values)
                                             i.SetInitialVariables(mappedVariables)
                                           End If
                                         End If
                                       End If
                                       i.IsAuxiliary = isAuxiliary
                                       i.IsDummy = isDummy
                                       ' Validation runs before the background lookup, so the
                                       ' background reads the item's variable values after
                                       ' validation.
                                       i.Validate()
                                       'add row-background variable-value here
                                       If definition IsNot Nothing AndAlso definition.RowBackgroundVariable IsNot Nothing Then
                                         ' The variable's value is parsed by the WPF
                                         ' BrushConverter. A value it cannot parse is logged, and
                                         ' the row keeps the white default.
                                         Dim v = definition.RowBackgroundVariable
                                         If i.HasVariable(v.Id) Then
                                           Dim rowBackgroundValue = i(v.Id).Value
                                           Dim cv As New BrushConverter
                                           Try
                                             rowBackground = DirectCast(cv.ConvertFromString(rowBackgroundValue), Brush)
                                           Catch ex As Exception
                                             logger.LogError("Failed to convert {0} to brush: {1}", rowBackgroundValue, ex.Message)
                                           End Try
                                         End If
                                       End If
                                       Return i
                                     End Function)
      'Naming getting stuck on components so a check is here to add components to the itemsd
      '#18843 Event can be fired by part getting added to the bom again. This was causing an exception as item 
      'with the same ID duplicated
      If definition Is Nothing Then
        ' With a definition, row must not be Nothing unless the item is a top-level auxiliary
        ' item. Without a definition, the item is also stored under
        ' the row key, or under its own id when there is no row. An existing entry for that key is
        ' kept.
        Dim key = If(row?.Key, item.Id)
        ' GetOrAdd keeps any item that is already stored under this key, so an earlier alias is
        ' not replaced.
        _items.GetOrAdd(key, Function(k) item)
      ElseIf Not definition.IsTopLevelAuxiliaryItem AndAlso Not id = row.Key Then
        'we want the reference to the part components if the user wants them in the InnerItems collection
        If definition.IncludeComponents Then
          ' Aliases the item under the row's key, so a later lookup by component key finds it. An
          ' existing entry under that key is kept.
          _items.GetOrAdd(row.Key, Function(k) item)
        End If
      End If
      ' A previous presenter for this item is taken off the grid and disposed before the new one
      ' is added. This keeps one row per item in the grid and in the map.
      If createItemPresenter Then
        Dim previousIp As ItemItemPresenter = Nothing
        If ItemRowMap.TryRemove(item, previousIp) Then
          If Me.Items.Contains(previousIp) Then Me.Remove(previousIp)
          previousIp.Dispose()
        End If
        Dim ip As New ItemItemPresenter(Me, Nothing, 0, item, rowBackground)
        Me.AddItem(ip)
        ' Column values are filled at once, without cancellation, so the row shows data as soon as
        ' it is added.
        ip.UpdateColumnValues(Threading.CancellationToken.None)
        ItemRowMap.Item(item) = ip
      End If
      logger.LogVerbose("**Created item {0} item for bomrow {1}", item.Id, If(row?.Key, "no BomRow"))
      Return item
    End Function

    ''' <summary>
    ''' Tells the caller whether CreateItemReference built a new reference or returned the one
    ''' already stored under the child's id.
    ''' </summary>
    Public Class CreateItemReferenceResult
      Public Property IsNew As Boolean
      Public Property Result As ItemReference
    End Class

    ''' <summary>
    ''' The self-reference check compares the objects as passed in. After that, both ends are
    ''' unwrapped through chained ItemReferences, so the stored reference always links the
    ''' underlying items.
    ''' </summary>
    Public Function CreateItemReference(definition As TableItemReferenceDefinitionSection,
                                        parent As Item,
                                        child As Item,
                                        createItemPresenter As Boolean,
                                        index As Integer,
                                        rowNumber As Integer,
                                        Optional bomRow As BomRow = Nothing) As CreateItemReferenceResult
      Trace.TraceInformation("Creating item reference {0} -> {1}", parent.Id, child.Id)
      If parent Is child Then
        Throw New InvalidOperationException("Item cannot reference itself")
      End If
      While TypeOf parent Is ItemReference
        parent = DirectCast(parent, ItemReference).ReferencedItem
      End While
      While TypeOf child Is ItemReference
        child = DirectCast(child, ItemReference).ReferencedItem
      End While
      Dim createItemAndReferenceResult As New CreateItemReferenceResult With {.IsNew = False}
      ' Keyed by the child's id, so each parent holds at most one reference per child. IsNew is
      ' set inside the factory, so it is True only when this call added the reference.
      createItemAndReferenceResult.Result = parent.References.GetOrAdd(child.Id,
                                           Function(id)
                                             Dim r As New SolbeLia.ObveVik.ItemReference(definition, parent, child, index, rowNumber, False, bomRow)
                                             Trace.TraceInformation("Adding reference {0} to parent {1}...", parent.Id, r.Id)
                                             createItemAndReferenceResult.IsNew = True
                                             r.SetInitialVariables(child.InitialVariableValues)
                                             r.Validate()
                                             Return r
                                           End Function)
      If createItemAndReferenceResult.IsNew AndAlso parent.References.Count > 0 Then
        ' The new reference is already in References, so the maximum includes its own position. If
        ' existing positions are 0 and 1 and the new one starts at 0, it gets 2.
        createItemAndReferenceResult.Result.Position = (From r In parent.References.Values Select r).Max(Function(r) r.Position) + 1
      End If
      ' A reference row is added only when the parent already has a presenter. It is placed as a
      ' child of that presenter.
      If createItemPresenter AndAlso ItemRowMap.ContainsKey(parent) Then
        Dim ip = ItemRowMap.Item(parent)
        Dim newIp = New ItemItemPresenter(Me, Nothing, 0, createItemAndReferenceResult.Result, Brushes.White)
        ip.AddChild(newIp, Nothing)
        ' If the child also has its own row, the reference row takes its background and clones of
        ' its children. The child's own row is then taken off the grid.
        If ItemRowMap.ContainsKey(child) Then
          Dim chip = ItemRowMap.Item(child)
          newIp.RowBackgroundBrush = chip.RowBackgroundBrush
          For Each cc In chip.Children
            newIp.AddChild(cc.Clone, Nothing)
          Next
          ' #13787 - remove collapsed row when you change a child's reference key
          If Me.Items.Contains(chip) Then
            Me.Remove(chip)
          End If
        End If
        ItemRowMap.Item(createItemAndReferenceResult.Result) = newIp
      End If
      Return createItemAndReferenceResult
    End Function

    Public ReadOnly Property ItemTableSection As ItemTableSection
      Get
        Return _tableDefinition
      End Get
    End Property

    ''' <summary>
    ''' The base class is disposed first. Then subscriptions and all row presenters are disposed,
    ''' and both caches are emptied before the definition is dropped.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
      MyBase.Dispose(disposing)
      For Each subscription In _subscriptions.Values
        subscription.Dispose()
      Next

      For Each itemPresenter In _itemRowMap
        itemPresenter.Value.Dispose()
      Next

      _itemRowMap.Clear()
      _items.Clear()

      Me._tableDefinition = Nothing

      If _throttledValidationSubscription IsNot Nothing Then
        _throttledValidationSubscription.Dispose()
        _throttledValidationSubscription = Nothing
      End If


    End Sub

#End Region

#Region "Selection"

    Friend Overrides Sub NotifySelectedItemsChanged()
      MyBase.NotifySelectedItemsChanged()
    End Sub

    ''' <summary>
    ''' Records the selection for usage tracking and then passes the underlying item to the mode's
    ''' selection.
    ''' </summary>
    Friend Overrides Sub OnItemSelected(item As TableViewItemPresenter)
      If item IsNot Nothing Then
        UsageProxy.ObveVik6.TableViewTab.ItemSelected(item.ToString)
      End If
      Mode.AddSelection(DirectCast(item, ItemItemPresenter).Item, False)
      Me.NotifySelectedItemsChanged()
    End Sub

    Friend Overrides Sub OnItemDeselected(item As TableViewItemPresenter)
      Dim i = DirectCast(item, ItemItemPresenter).Item
      Mode.RemoveSelection(i, False)
      Me.NotifySelectedItemsChanged()
    End Sub

    ''' <summary>
    ''' Rebuilds the columns from the table definition, one presenter per variable-column section,
    ''' keyed by the section id.
    ''' </summary>
    Protected Overrides Sub UpdateColumns()
      Columns.Clear()
      Dim profile = Me.Mode.Application.Profile

      For Each vcs In _tableDefinition.Columns.Children.AsEnumerable(Of VariableColumnSection)()
        Columns.Add(vcs.Id, New VariableColumnPresenter(Me, vcs))
      Next
    End Sub

#End Region

#Region "Virtualization"

    Private ReadOnly _subscriptions As New Dictionary(Of TableViewItemPresenter, IDisposable)

#End Region

    ''' <summary>
    ''' Set by Update through its backing field _currentRoot. RootHasChanged compares against it.
    ''' </summary>
    Friend ReadOnly Property CurrentRoot As BomRow

    ''' <summary>
    ''' Builds a fresh root each time and compares keys without regard to case, so "ABC" and "abc"
    ''' count as the same root. If either root is missing, it reports a change. It does not update
    ''' CurrentRoot.
    ''' </summary>
    Public Function RootHasChanged() As Boolean
      Dim newRoot = CreateRootRow()
      If _currentRoot Is Nothing Or newRoot Is Nothing Then Return True
      Return Not String.Equals(_currentRoot.Key, newRoot.Key, StringComparison.InvariantCultureIgnoreCase)
    End Function

    Public Overrides Function Update(token As Threading.CancellationToken, Optional onCompleted As Action = Nothing) As Threading.Tasks.Task
      ' Part numbers are ignored unless the table groups by part number.
      Me.Mode.IgnorePartNumbers = Not Me.ItemTableSection.PartConfigurationGrouping = SolbeLia.Interfaces.Cad.PartConfigurationGrouping.GroupByPartNumber
      Dim newRoot = CreateRootRow()
      _currentRoot = newRoot
      ' Clears all rows and both caches after the new root is stored. The task returned below is
      ' already completed.
      ClearItems()
      Dim pm = TryCast(Mode.Presenter, PropertiesModePresenter)
      If pm IsNot Nothing Then
        ' Resets the properties presenter's value source to Cancel, but only when the mode
        ' presenter is a PropertiesModePresenter.
        pm.VariableValueSource = VariableValueSource.Cancel    'default as cancelation
      End If
      Return Threading.Tasks.Task.CompletedTask

    End Function

    ''' <summary>
    ''' Clears the base rows before the item caches, and disposes each subscription before emptying
    ''' that dictionary.
    ''' </summary>
    Public Overrides Sub ClearItems()
      MyBase.ClearItems()
      _items.Clear()
      _itemRowMap.Clear()
      For Each subscription In _subscriptions.Values
        subscription.Dispose()
      Next
      _subscriptions.Clear()

    End Sub

    Public Overrides Sub GotFocus()
      'do nothing for now
    End Sub

    Public Overridable Sub NotifyVariableValueSourceChanged()

    End Sub

    ''' <summary>
    ''' Removes the item's references first, recursively, and for a reference also its target item.
    ''' Then it takes the item's row off the grid and out of ItemRowMap.
    ''' </summary>
    Public Sub RemoveItem(item As Item)
      If item Is Nothing Then Exit Sub
      For Each ref In item.References.Values
        RemoveItem(ref)
      Next
      If TypeOf item Is ItemReference Then
        Dim ir = DirectCast(item, ItemReference)
        RemoveItem(ir.ReferencedItem)
      End If

      If ItemRowMap.ContainsKey(item) Then
        Dim ip = ItemRowMap.Item(item)
        Me.Remove(ip)
        Dim oldIp As ItemItemPresenter = Nothing
        ' This loop retries until the removal succeeds or the item is no longer in the map.
        While Not _itemRowMap.TryRemove(item, oldIp) AndAlso _itemRowMap.ContainsKey(item)
          Trace.TraceError("Failed to remove item, retrying...")
        End While
      End If
    End Sub

#Region "Display"

    ''' <summary>
    ''' Column widths are stored per table, under DocumentManagerMode / TableColumns / table id /
    ''' ColumnWidths.
    ''' </summary>
    Public Overrides Function GetColumnWidthSettings() As SolbeLia.Library.Settings.Section
      Return Me.Mode.Application.Settings.Sections("DocumentManagerMode").
                               Sections("TableColumns").
                               Sections(_tableDefinition.Id).
                               Sections("ColumnWidths")
    End Function

    ''' <summary>
    ''' Sort orders use the same per-table path as widths, ending in ColumnSortOrders.
    ''' </summary>
    Public Overrides Function GetColumnSortSettings() As SolbeLia.Library.Settings.Section
      Return Me.Mode.Application.Settings.Sections("DocumentManagerMode").
                               Sections("TableColumns").
                               Sections(_tableDefinition.Id).
                               Sections("ColumnSortOrders")
    End Function

    ''' <summary>
    ''' The first item definition whose classification applies to the row decides the answer.
    ''' Definitions without a classification are skipped. If none applies, the result is False.
    ''' </summary>
    Public Function ShouldIncludeComponentsOf(bomRow As IBomRow) As Boolean Implements IItemTable.ShouldIncludeComponentsOf
      Dim logger = ClassificationSectionBase.DummyLogger.Instance
      For Each itemDefinition In Me.ItemTableSection.TableItems.Children.AsEnumerable(Of TableItemDefinitionSection)()

        Dim cl = itemDefinition.Classification

        ' CType throws InvalidCastException if the IBomRow passed in is not a BomRow.
        Dim mybomrow = CType(bomRow, BomRow) 'cast is required for this function to work
        If cl IsNot Nothing AndAlso cl.AppliesTo(mybomrow, logger) Then
          Return itemDefinition.IncludeComponents
        End If
      Next
      Return False
    End Function

#End Region


#Region "Debug"

    ''' <summary>
    ''' Writes every cached item id, and each of its reference ids, to the trace output. An item
    ''' stored under two keys is listed twice.
    ''' </summary>
    Protected Sub ListItems()
      For Each i In _items.Values
        Trace.WriteLine("ID: " & i.Id)
        For Each ref In i.References.Values
          Trace.WriteLine("REF ID: " & ref.Id)
        Next
      Next
    End Sub

#End Region

#Region "References"

    ''' <summary>
    ''' Depth-first search that checks the presenter itself before its children. The key match is
    ''' ordinal and case-sensitive, and the first match found is returned. Children that are not
    ''' ItemItemPresenters are skipped.
    ''' </summary>
    Private Function FindReference(ip As ItemItemPresenter, referenceKey As String) As ItemItemPresenter
      If TypeOf ip.Item Is ItemReference Then
        Dim ir = DirectCast(ip.Item, ItemReference)
        If String.Equals(referenceKey, ir.ReferenceKey) Then
          Return ip
        End If
      End If
      For Each cip In ip.Children
        If TypeOf cip Is ItemItemPresenter Then
          Dim rip = FindReference(DirectCast(cip, ItemItemPresenter), referenceKey)
          If rip IsNot Nothing Then Return rip
        End If
      Next
      Return Nothing
    End Function

    ''' <summary>
    ''' Searches the subtree of every mapped presenter. Dictionary order is not defined, so if
    ''' several rows share the reference key, any one of them may be returned.
    ''' </summary>
    Private Function GetItemReferencePresenter(item As ItemReference) As ItemItemPresenter
      For Each ip In _itemRowMap.Values
        Dim rip = FindReference(ip, item.ReferenceKey)
        If rip IsNot Nothing Then Return rip
      Next
      Return Nothing
    End Function


    ''' <summary>
    ''' References are found by their reference key in the presenter trees; plain items are looked
    ''' up directly in the map. An item with no row is left unchanged.
    ''' </summary>
    Friend Sub SetRowBackground(item As Item, brush As Brush)
      If TypeOf item Is ItemReference Then
        Dim rip = GetItemReferencePresenter(DirectCast(item, ItemReference))
        If rip IsNot Nothing Then
          rip.RowBackgroundBrush = brush
        End If
      Else
        If _itemRowMap.ContainsKey(item) Then
          _itemRowMap.Item(item).RowBackgroundBrush = brush
        End If
      End If
    End Sub

#End Region

  End Class

End Namespace
