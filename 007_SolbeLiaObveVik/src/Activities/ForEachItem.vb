' Walks the item tree under the selected rows of an item table, running optional handlers at the
' start and end of each item and for each child. Execute picks the table and stores a lazy
' ItemEnumerator and its IEnumerator in workflow variables. InternalExecute then takes one result
' at a time and schedules the matching delegate with itself as the completion callback, so the
' walk goes on only after each handler finishes. OnCompleted clears both variables when the walk
' ends or is cancelled.
Imports System.Activities
Imports System.Activities.Validation
Imports System.ComponentModel
Imports System.Drawing
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.ObveVik.Activities.Designers

Namespace SolbeLia.ObveVik.Activities

    <ToolboxBitmap(GetType(ForEachItem), "Refresh_32x32.png")>
    <ActivityGroup("Table Items")>
    Public Class ForEachItem
        Inherits ObveVikActivityBase

        <Category("Input")>
        <Description("Item table whose items to enumerate.")>
        Public Property ItemTable As InArgument(Of IItemTable)

        <Browsable(False)>
        Public Property StartItem As ForEachItemDelegate

        <Browsable(False)>
        Public Property EndItem As ForEachItemDelegate

        <Browsable(False)>
        Public Property ForEachChild As ForEachItemDelegate

        <Category("Behavior")>
        <Description("If se to True, skips items which have already been visited.")>
        Public Property SkipVisitedItems As Boolean = False

        ''' <summary>
        ''' Held only to keep the enumerator alive as workflow state for the run; both variables
        ''' must be registered in CacheMetadata before they can be set.
        ''' </summary>
        Private _enumerator As New Variable(Of ItemEnumerator)

        Private _items As New Variable(Of IEnumerator(Of ItemEnumerator.ItemEnumeratorResult))

        Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)

            metadata.AddImplementationVariable(_items)
            metadata.AddImplementationVariable(_enumerator)
        End Sub

        Protected Overrides Sub Execute(context As NativeActivityContext)
            If IsCancellationRequested(context) Then Return
            MyBase.Execute(context)
            ' When disabled, the activity completes at once and nothing is enumerated or
            ' scheduled.
            If [IsEnabled].[Get](context) = False Then
                OnCompleted(context)
                Return
            End If

            ' With no table given, the fallback order is: the dummy grid when there is no
            ' presenter or table view, otherwise the content of the active tab.
            Dim grid As ItemGridPresenter = ItemTable.[Get](context)
            If grid Is Nothing Then
                Dim obveVik As ObveVikImplementation = Me.GetObveVik(context)
                ' The null-conditional covers a missing Presenter as well as a missing
                ' TableViewPresenter.
                If obveVik.DocumentManagerMode.Presenter?.TableViewPresenter Is Nothing Then
                    grid = obveVik.DocumentManagerMode.DummyItemGrid
                Else
                    ' If the active tab is not an ItemTabPresenter, TryCast yields Nothing and the
                    ' check below completes the activity without any walk.
                    grid = TryCast(obveVik.DocumentManagerMode.Presenter.TableViewPresenter.ActiveTab, ItemTabPresenter)?.ContentPresenter
                End If
            End If

            If grid Is Nothing Then
                OnCompleted(context)
                Return
            End If

            ' A new enumerator is built for each run, so the set of visited ids starts empty every
            ' time. Nothing is enumerated until the first MoveNext.
            Dim enumerator = New ItemEnumerator(grid, SkipVisitedItems)
            _enumerator.[Set](context, enumerator)
            _items.[Set](context, enumerator.Items.GetEnumerator())

            ' The first step runs with no activity instance, so OnCompleted gets Nothing if the
            ' walk is empty.
            InternalExecute(context, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Advances the walk by one result. It is both the first call and the completion callback
        ''' of every scheduled delegate, so each handler finishes before the next result is
        ''' produced. A result with no handler is passed over by looping to the next result.
        ''' </summary>
        Private Sub InternalExecute(context As NativeActivityContext, activity As ActivityInstance, output As IDictionary(Of String, Object))
            Dim obveVik As ObveVikImplementation = Me.GetObveVik(context)
            Dim en = _items.[Get](context)
            Do
            ' Cancellation is checked before every result, so a cancel takes effect between
            ' handlers rather than in the middle of one.
            If obveVik.CancellationToken.IsCancellationRequested OrElse Not en.MoveNext Then
                OnCompleted(context, activity)
                Return
            End If

            ' The keys are matched by name to the delegate's arguments "Item" and "Parent". Parent
            ' is Nothing for a selected row that has no parent item.
            Dim args As New Dictionary(Of String, Object)()
            args("Item") = en.Current.Item
            args("Parent") = en.Current.Parent

            Select Case en.Current.Type
                Case ItemEnumerator.ItemEnumeratorResult.ResultType.StartItem
                    If StartItem IsNot Nothing AndAlso StartItem.Handler IsNot Nothing Then
                        context.ScheduleDelegate(StartItem, args, New DelegateCompletionCallback(AddressOf InternalExecute))
                    Else
                        Continue Do
                    End If
                    ' Return after scheduling; the completion callback re-enters InternalExecute
                    ' for the next result.
                    Exit Sub

                Case ItemEnumerator.ItemEnumeratorResult.ResultType.EndItem
                    If EndItem IsNot Nothing AndAlso EndItem.Handler IsNot Nothing Then
                        context.ScheduleDelegate(EndItem, args, New DelegateCompletionCallback(AddressOf InternalExecute))
                    Else
                        Continue Do
                    End If
                    Exit Sub

                Case ItemEnumerator.ItemEnumeratorResult.ResultType.Child
                    If ForEachChild IsNot Nothing AndAlso ForEachChild.Handler IsNot Nothing Then
                        context.ScheduleDelegate(ForEachChild, args, New DelegateCompletionCallback(AddressOf InternalExecute))
                    Else
                        Continue Do
                    End If
                    Exit Sub

            End Select
            Loop
        End Sub

        Protected Overrides Sub OnCompleted(context As NativeActivityContext, activity As ActivityInstance)
            MyBase.OnCompleted(context, activity)
            ' Releasing both variables drops the enumerator and its visited set once the walk is
            ' over.
            _enumerator.[Set](context, Nothing)
            _items.[Set](context, Nothing)
        End Sub

    End Class

    ''' <summary>
    ''' Adds the Parent argument to the delegate so handlers see which item led to the current one.
    ''' </summary>
    Public Class ForEachItemDelegate
        Inherits UsingItemDelegate
        Public Property Parent As DelegateInArgument(Of IItem)
    End Class

    Partial Public Class ItemEnumerator

        Private _skipVisited As Boolean
        Private _grid As ItemGridPresenter

        ''' <summary>
        ''' Ids of every item reached, shared by Items and GetItems across the whole walk. Ids are
        ''' recorded even when skipping is off.
        ''' </summary>
        Private _exportedItems As New HashSet(Of String)()

        Friend Sub New(itemGrid As ItemGridPresenter, skipVisited As Boolean)
            _grid = itemGrid
            _skipVisited = skipVisited
        End Sub

        ''' <summary>
        ''' Yields StartItem, then each child subtree, then EndItem. An item without a
        ''' mode yields nothing.
        ''' </summary>
        Private Iterator Function GetItems(item As Item, parent As Item) As IEnumerable(Of ItemEnumeratorResult)
            If item IsNot Nothing AndAlso item.Mode IsNot Nothing Then
                Yield New ItemEnumeratorResult(ItemEnumeratorResult.ResultType.StartItem, item, parent)
                ' For a reference, the children come from the item it points to. They are ordered
                ' by Index, then RowNumber, then the target's Index, with 0 when there is no
                ' target.
                For Each child In (From i In If(TryCast(item, ItemReference)?.ReferencedItem, item).References.Values Order By i.Index, i.RowNumber, If(i.ReferencedItem?.Index, 0))
                    ' Add runs first, so the id is recorded whether or not it is skipped. With
                    ' skipping on, a child already reached under another parent yields nothing,
                    ' not even its Start and End results.
                    If Not _exportedItems.Add(child.Id) AndAlso _skipVisited Then Continue For
                    ' The current item, which may be the reference itself, is passed as the
                    ' parent. For selected A with one child B, the walk yields Start A, Start B,
                    ' End B, End A.
                    For Each p In GetItems(child, item)
                        Yield p
                    Next
                Next
                Yield New ItemEnumeratorResult(ItemEnumeratorResult.ResultType.EndItem, item, parent)
            End If
        End Function

        Public Iterator Function Items() As IEnumerable(Of ItemEnumeratorResult)
            ' The selection is copied and sorted by item Index, then RowNumber, when enumeration
            ' begins. Later changes to the selection do not affect this walk.
            Dim l As New List(Of ItemItemPresenter)(From i In _grid.SelectedItems.OfType(Of ItemItemPresenter)() Order By i.Item?.Index, i.RowNumber)

            For Each i In l
                If i.Item IsNot Nothing Then
                    ' With skipping on, a selected row whose item was already reached as a
                    ' descendant of an earlier row is left out.
                    If Not _exportedItems.Add(i.Item.Id) AndAlso _skipVisited Then Continue For
                    For Each child In GetItems(i.Item, i.ParentItem?.Item)
                        Yield child
                    Next
                End If
            Next
        End Function

    End Class

End Namespace
