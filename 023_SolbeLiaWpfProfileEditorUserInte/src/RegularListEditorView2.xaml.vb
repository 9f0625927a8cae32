' Builds and maintains the columns of the Xceed DataGrid `DataGrid1` from a
' `RegularListEditorPresenter`, drives cell-to-cell editing from the keyboard by injecting
' synthetic key presses, and lets rows be reordered by dragging them. Setting `Presenter` runs a
' fixed sequence: detach the old presenter's events and clear the columns, assign `DataContext`,
' then build columns for the new presenter and attach its events. The `_currentColumns` dictionary
' mirrors `DataGrid1.Columns` by column Id, so column renames can find their grid column. Drag
' state lives in dependency properties plus `_startPos`: a press on a row starts the drag,
' movement beyond the threshold shows a one-row popup and selects the hovered row, and releasing
' over a row asks the presenter to reorder before the drag is reset.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor
Imports SolbeLia.Wpf.UserInterface
Imports Xceed.Wpf.DataGrid

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input

<Represents(GetType(RegularListEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class RegularListEditorView2
    Implements IView

#Region "Private Fields"

    ''' <summary>
    ''' Keys are presenter column Ids and values are the grid columns built for them; it is always
    ''' cleared together with `DataGrid1.Columns` so the two stay in step.
    ''' </summary>
    Private _currentColumns As New Dictionary(Of String, Column)
    ''' <summary>
    ''' Minimum pointer travel, in units measured relative to `DataGrid1`, before a pressed drag
    ''' shows its popup.
    ''' </summary>
    Private _moveThreshold As Double = 3
    ''' <summary>
    ''' Grid-relative point where the left button went down on a row; the origin for the drag
    ''' distance.
    ''' </summary>
    Private _startPos As Point

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' The setter wraps the assignment so the old presenter's handlers are removed before the new
    ''' presenter's are added, keeping only one presenter updating this grid.
    ''' </summary>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            OnDataContextChanging()
            DataContext = value
            OnDataContextChanged()
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing when `DataContext` is not a `RegularListEditorPresenter`, and the handlers
    ''' then skip their work.
    ''' </summary>
    Private ReadOnly Property TypedPresenter As RegularListEditorPresenter
        Get
            Return TryCast(DataContext, RegularListEditorPresenter)
        End Get
    End Property

#End Region

#Region "Presenter Event Handlers"

    Private Sub OnDataContextChanging()

        ' Unregister from the old presenter's events if this DataContext is changing
        ' rather than being set for the first time.

        Dim oldPresenter = TypedPresenter

        If oldPresenter IsNot Nothing Then
            RemoveHandler oldPresenter.ColumnPresenters.CollectionChanged, AddressOf OnColumnsChanged
            RemoveHandler oldPresenter.ColumnChanged, AddressOf OnColumnChanged
            ' Both are cleared so that rebuilding from the next presenter can add the same Ids
            ' again without `Dictionary.Add` throwing.
            _currentColumns.Clear()
            DataGrid1.Columns.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Only the title is synchronized, taken from the column presenter's `Name`; Ids with no grid
    ''' column are ignored.
    ''' </summary>
    Private Sub OnColumnChanged(sender As RegularListEditorPresenter, columnPresenter As RegularListEditorPresenter.RegularListColumnPresenter)
        If CurrentColumns.ContainsKey(columnPresenter.Column.Id) Then
            CurrentColumns(columnPresenter.Column.Id).Title = columnPresenter.Name
        End If
    End Sub

    Private Sub OnDataContextChanged()

        ' Update the view to reflect the current presenter state and register for the
        ' presenter's events to keep it up to date.

        Dim newPresenter = TypedPresenter

        If newPresenter IsNot Nothing Then

            ' Columns that already exist are built here, so later Add notifications cover only
            ' columns added after the subscription.
            For Each columnPresenter In newPresenter.ColumnPresenters
                AddNewColumn(columnPresenter)
            Next

            AddHandler newPresenter.ColumnPresenters.CollectionChanged, AddressOf OnColumnsChanged
            AddHandler newPresenter.ColumnChanged, AddressOf OnColumnChanged
        End If

    End Sub

    ''' <summary>
    ''' Only Add and Reset actions change the grid; any other action leaves the columns as they are.
    ''' </summary>
    Private Sub OnColumnsChanged(sender As Object,
                                 e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)

        ' Update the view whenever the presenter's column collection changes.

        Select Case e.Action

            Case Specialized.NotifyCollectionChangedAction.Add

                ' Add a column for each column that has been
                ' added to the presenter.

                For Each columnPresenter In e.NewItems
                    ' `e.NewItems` is untyped, so each item is converted to the column presenter
                    ' type when passed to `AddNewColumn`.
                    AddNewColumn(columnPresenter)
                Next

            Case Specialized.NotifyCollectionChangedAction.Reset

                ' Remove all columns.

                _currentColumns.Clear()
                DataGrid1.Columns.Clear()

        End Select

    End Sub

    Private ReadOnly Property CurrentColumns As Dictionary(Of String, Column)
        Get
            Return _currentColumns
        End Get
    End Property

    ''' <summary>
    ''' The column goes into the grid first and then into the dictionary, whose `Add` throws if the
    ''' Id is already present.
    ''' </summary>
    Private Sub AddNewColumn(c As RegularListEditorPresenter.RegularListColumnPresenter)
        ' The initial header comes from the column's `Name`; later renames come from the column
        ' presenter's `Name` via `OnColumnChanged`.
        Dim col As Column = CreateColumn(c.Column.Id, c.Column.Name)
        DataGrid1.Columns.Add(col)
        CurrentColumns.Add(c.Column.Id, col)
    End Sub

    ''' <summary>
    ''' Cells display and edit through the ValueBuilder template resources, and `FindResource`
    ''' throws if a key cannot be found. Both `FieldName` and the binding path index the row's
    ''' `Value` by Id; for example, an Id of `abc` gives `Value[abc]`.
    ''' </summary>
    Private Function CreateColumn(columnRef As String, title As String) As Column
        Dim col As New Column
        col.CellContentTemplate = FindResource("ValueBuilderCellTemplate")
        If col.CellEditor Is Nothing Then
            col.CellEditor = New CellEditor()
        End If
        col.CellEditor.EditTemplate = FindResource("ValueBuilderColumnCellEditor")

        col.DisplayMemberBindingInfo = New DataGridBindingInfo()
        col.FieldName = $"Value[{columnRef}]"
        col.DisplayMemberBindingInfo.Path = New PropertyPath($"Value[{columnRef}]")
        col.Title = title
        Return col
    End Function

    ''' <summary>
    ''' Gives the drag popup grid a column matching a `DataGrid1` column in templates, field,
    ''' binding path, title and width.
    ''' </summary>
    Private Function Duplicate(c As Column) As Column
        Dim col As New Column

        col.CellContentTemplate = FindResource("ValueBuilderCellTemplate")
        If col.CellEditor Is Nothing Then
            col.CellEditor = New CellEditor()
        End If
        col.CellEditor.EditTemplate = FindResource("ValueBuilderColumnCellEditor")
        col.DisplayMemberBindingInfo = New DataGridBindingInfo()
        col.FieldName = c.FieldName
        col.DisplayMemberBindingInfo.Path = c.DisplayMemberBindingInfo.Path
        col.Title = c.Title
        col.Width = c.Width

        Return col
    End Function

    ''' <summary>
    ''' Uses the same `Value[id]` naming as `CreateColumn`, with the raw Id as the title and the
    ''' values typed as strings.
    ''' </summary>
    Private Function CreateItemProperty(columnRef As String) As DataGridItemProperty
        Dim col As New DataGridItemProperty
        col.Title = columnRef
        col.Name = $"Value[{columnRef}]"
        col.ValuePath = $"Value[{columnRef}]"
        col.DataType = GetType(String)

        Return col
    End Function

    Private Sub UpdateView()

        Dim currentPresenter = DirectCast(Me.Presenter, RegularListEditorPresenter)

    End Sub

#End Region

    Private Sub DataGrid1_PreviewKeyDown(sender As Object, e As KeyEventArgs)


        Select Case e.Key
            Case Input.Key.Tab
                ' `BeginInvoke` defers the injected F2 until after the grid has handled this Tab,
                ' so F2 reaches the cell that just received focus and opens it for editing.
                Me.Dispatcher.BeginInvoke(Sub()

                                              Dim newEventArgs = New KeyEventArgs(e.KeyboardDevice, e.InputSource, e.Timestamp, Input.Key.F2)
                                              newEventArgs.RoutedEvent = Input.Keyboard.KeyDownEvent
                                              System.Windows.Input.InputManager.Current.ProcessInput(newEventArgs)
                                          End Sub)


            Case Input.Key.Enter

                Dim keysQueue As Queue(Of Input.Key)
                Dim timer As System.Timers.Timer
                Dim addTab As Boolean = True

                ' On the last item the presenter is asked for a new row, and no Tab is queued, so
                ' only F2 is replayed.
                If DataGrid1.Items.CurrentPosition = DataGrid1.Items.Count - 1 Then
                    addTab = False
                    Me.Dispatcher.BeginInvoke(Sub()
                                                  TypedPresenter.AddNewRow()
                                              End Sub)

                End If

                ' From the last column, the current item advances to the next row.
                If DataGrid1.CurrentColumn Is DataGrid1.Columns.Last() Then
                    Me.Dispatcher.BeginInvoke(Sub()
                                                  DataGrid1.Items.MoveCurrentToNext()
                                              End Sub)
                End If

                Me.Dispatcher.BeginInvoke(Sub()
                                              DataGrid1.BeginEdit()
                                          End Sub)
                ' The timer replays the queued keys one per 50 ms tick. For an Enter in a middle
                ' row, Tab is sent at about 50 ms and F2 at about 100 ms; the third tick finds the
                ' queue empty and disposes the timer.
                timer = New Timers.Timer(50)
                keysQueue = New Queue(Of Input.Key)
                If addTab Then keysQueue.Enqueue(Input.Key.Tab)
                keysQueue.Enqueue(Input.Key.F2)


                AddHandler timer.Elapsed,
                     Sub()

                         If keysQueue.Count = 0 Then
                             timer.Enabled = False
                             timer.Dispose()
                             timer = Nothing
                             Exit Sub
                         End If
                         Dim nextKey = keysQueue.Dequeue

                         ' `Elapsed` runs on a thread-pool thread, so the key is raised through
                         ' the dispatcher. `Invoke` waits until the key has been processed before
                         ' the timer is re-armed.
                         Me.Dispatcher.Invoke(Sub()

                                                  Dim newEventArgs = New KeyEventArgs(e.KeyboardDevice, e.InputSource, e.Timestamp, nextKey)
                                                  newEventArgs.RoutedEvent = Input.Keyboard.KeyDownEvent
                                                  System.Windows.Input.InputManager.Current.ProcessInput(newEventArgs)

                                              End Sub)

                         ' `AutoReset` is False, so the timer is re-armed manually after each key,
                         ' giving exactly one tick at a time.
                         timer.Enabled = True

                     End Sub

                timer.AutoReset = False
                timer.Enabled = True
                ' Marking Enter handled stops the grid's own Enter behaviour from running
                ' alongside the replayed keys.
                e.Handled = True

        End Select


    End Sub

#Region "Drag Drop"

    ''' <summary>
    ''' These are dependency properties so that XAML can bind to or trigger on the drag state.
    ''' </summary>
    Public Shared ReadOnly IsStartingDraggingProperty As DependencyProperty = _
        DependencyProperty.Register("IsStartingDragging", _
                                    GetType(Boolean), _
                                    GetType(RegularListEditorView2), _
                                    New PropertyMetadata(False))

    Public Shared ReadOnly IsDraggingProperty As DependencyProperty = _
        DependencyProperty.Register("IsDragging", _
                                    GetType(Boolean), _
                                    GetType(RegularListEditorView2), _
                                    New PropertyMetadata(False))

    Public Shared ReadOnly DraggedRowProperty As DependencyProperty = _
        DependencyProperty.Register("DraggedRow", _
                                    GetType(RegularListRowPresenter), _
                                    GetType(RegularListEditorView2), _
                                    New PropertyMetadata(Nothing))

    ''' <summary>
    ''' Gets or sets a value that indicates whether dragging is eminent.
    ''' </summary>
    '''
    Public Property IsStartingDragging As Boolean
        Get
            Return GetValue(IsStartingDraggingProperty)
        End Get
        Set(value As Boolean)
            SetValue(IsStartingDraggingProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value that indicates whether dragging is active.
    ''' </summary>
    '''
    Public Property IsDragging As Boolean
        Get
            Return GetValue(IsDraggingProperty)
        End Get
        Set(value As Boolean)
            SetValue(IsDraggingProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the dragged row component.
    ''' </summary>
    '''
    Public Property DraggedRow As RegularListRowPresenter
        Get
            Return GetValue(DraggedRowProperty)
        End Get
        Set(value As RegularListRowPresenter)
            SetValue(DraggedRowProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' `IsDragging` must be set before `UpdateDragPopUp`, which returns early when it is False.
    ''' </summary>
    Private Sub StartDrag(row As RegularListRowPresenter)
        Me.IsDragging = True
        Me.DraggedRow = row
        UpdateDragPopUp()
    End Sub

    ''' <summary>
    ''' Closes and empties the popup, then clears the flag; this runs after every drop and whenever
    ''' the pointer leaves all rows mid-drag.
    ''' </summary>
    Private Sub ResetDrag()
        Me.DraggedRow = Nothing
        DragPopUp.IsOpen = False
        DragPopUpGrid.ItemsSource = Nothing
        Me.IsDragging = False
    End Sub

    Private Sub DataGrid1_PreviewMouseMove(sender As Object, e As Input.MouseEventArgs)
        Return
    End Sub

    ''' <summary>
    ''' Any press on a row that has a data context records `_startPos` and sets
    ''' `IsStartingDragging`. Only a `RegularListRowPresenter` row actually starts the drag.
    ''' </summary>
    Private Sub DataGrid1_PreviewMouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)

        Dim clickedRow As Row = UIHelpers.TryFindFromPoint(Of Row)(sender, e.GetPosition(DataGrid1))
        Trace.WriteLine("Preview mouse left is down")


        If Not clickedRow Is Nothing AndAlso Not clickedRow.DataContext Is Nothing Then

            _startPos = e.GetPosition(DataGrid1)
            Me.IsStartingDragging = True

            If TypeOf clickedRow.DataContext Is RegularListRowPresenter Then
                StartDrag(CType(clickedRow.DataContext, RegularListRowPresenter))
            End If
        End If
    End Sub

    ''' <summary>
    ''' The popup grid shows a single item, the dragged row, through copies of every `DataGrid1`
    ''' column, at a fixed height of 32.
    ''' </summary>
    Private Sub UpdateDragPopUp()
        If Not IsDragging Then Return

        Dim rows = New List(Of RegularListRowPresenter)()
        rows.Add(DraggedRow)

        Dim popupGrid = DragPopUpGrid
        popupGrid.Width = DataGrid1.Width
        popupGrid.Height = 32

        popupGrid.Columns.Clear()

        For Each sourceColumn In DataGrid1.Columns
            Dim c = Duplicate(sourceColumn)

            popupGrid.Columns.Add(c)
        Next

        popupGrid.ItemsSource = rows
        popupGrid = Nothing

    End Sub

    ''' <summary>
    ''' Acts only while dragging with the left button held. The distance is Euclidean: from (10,10)
    ''' to (12,12) it is about 2.83, under the threshold of 3, so nothing happens; at (13,14) it is
    ''' 5, and the popup opens.
    ''' </summary>
    Private Sub DataGrid1_MouseMove(sender As Object,
                                    e As System.Windows.Input.MouseEventArgs)

        If Not IsDragging Then
            Exit Sub
        End If

        If e.LeftButton() <> MouseButtonState.Pressed Then
            Exit Sub
        End If

        Dim currentPoint = e.GetPosition(DataGrid1)

        Dim distanceFromStartPoint As Double = Math.Sqrt(Math.Pow(currentPoint.X - _startPos.X, 2) +
                                                         Math.Pow(currentPoint.Y - _startPos.Y, 2))

        If distanceFromStartPoint < _moveThreshold Then
            Exit Sub
        End If


        If Not DragPopUp.IsOpen Then

            DragPopUp.IsOpen = True
        End If

        Dim popupSize As New Size(DragPopUp.ActualWidth,
                         DragPopUp.ActualHeight)
        ' The popup is placed at the pointer's position relative to this view and keeps its
        ' current rendered size.
        DragPopUp.PlacementRectangle = New Rect(e.GetPosition(Me), popupSize)


        Dim positionLV As Point = e.GetPosition(DataGrid1)
        ' The hovered row is selected as feedback for the drop target; moving off every row
        ' cancels the whole drag.
        Dim hoveredRow As Row = UIHelpers.TryFindFromPoint(Of Row)(DataGrid1, positionLV)

        If Not hoveredRow Is Nothing Then
            If TypeOf hoveredRow.DataContext Is RegularListRowPresenter Then
                Dim rowPresenter = CType(hoveredRow.DataContext, RegularListRowPresenter)
                DataGrid1.SelectedItem = rowPresenter
            End If
        Else
            ResetDrag()
        End If

    End Sub

    ''' <summary>
    ''' Uses the same drop logic as `DataGrid1_PreviewMouseLeftButtonUp`. Whichever runs first
    ''' clears `IsDragging` through `ResetDrag`, so the other then does nothing.
    ''' </summary>
    Private Sub Grid_MouseLeftButtonUp(sender As Object,
                                       e As System.Windows.Input.MouseButtonEventArgs)
        Trace.WriteLine(" mouse left is up")

        If IsDragging Then
            ' Check if the position of the mouse button release is over the DragSource control.

            Dim mousePosition = e.GetPosition(DataGrid1)
            Dim mouseOnRow = UIHelpers.TryFindFromPoint(Of Row)(DataGrid1, mousePosition)

            If mouseOnRow IsNot Nothing AndAlso TypeOf mouseOnRow.DataContext Is RegularListRowPresenter Then

                Dim draggedOverRow = DirectCast(mouseOnRow.DataContext, RegularListRowPresenter)

                ' The dragged row and the row under the pointer are passed to `ReorderRows`, and
                ' these may be the same row.
                TypedPresenter.ReorderRows(DraggedRow, draggedOverRow)
            End If
            ' The drag ends whether or not the release landed on a row.
            ResetDrag()
        End If


    End Sub

    Private Sub Grid_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs)
    End Sub

    ''' <summary>
    ''' Releasing the button outside any row still ends the drag without reordering.
    ''' </summary>
    Private Sub DataGrid1_PreviewMouseLeftButtonUp(sender As Object,
                                               e As System.Windows.Input.MouseButtonEventArgs)

        Trace.WriteLine("preview mouse left is up")
        If IsDragging Then

            ' Check if the position of the mouse button release is over the DragSource control.
            Dim mousePosition = e.GetPosition(DataGrid1)
            Dim mouseOnRow = UIHelpers.TryFindFromPoint(Of Row)(DataGrid1, mousePosition)

            If mouseOnRow IsNot Nothing AndAlso TypeOf mouseOnRow.DataContext Is RegularListRowPresenter Then

                Dim draggedOverRow = DirectCast(mouseOnRow.DataContext, RegularListRowPresenter)

                TypedPresenter.ReorderRows(DraggedRow, draggedOverRow)

            End If

            ResetDrag()

        End If
    End Sub


    ''' <summary>
    ''' Wired through its `Handles` clause; it only writes a trace line for each binding source
    ''' update.
    ''' </summary>
    Private Sub DataGrid1_SourceUpdated(sender As Object, e As System.Windows.Data.DataTransferEventArgs) Handles DataGrid1.SourceUpdated
        Trace.WriteLine("Source updated. ")
    End Sub

#End Region

End Class
