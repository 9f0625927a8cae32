Imports System.Threading
Imports System.Threading.Tasks
Imports System.Windows.Media

Namespace SolbeLia.ObveVik

    Partial Public Class PrintGridPresenter

        ''' <summary>
        ''' Raised after the columns were made again for another batch profile, so that the view
        ''' rebuilds its grid columns.
        ''' </summary>
        Public Event ColumnsUpdated As EventHandler

        Friend Sub New(mode As PrintMode)
            MyBase.New(mode)
        End Sub

        Private ReadOnly Property ModePresenter As PrintModePresenter
            Get
                Return TryCast(Mode.Presenter, PrintModePresenter)
            End Get
        End Property

        Private ReadOnly Property Profile As PrintProfileSection
            Get
                Dim presenter = ModePresenter
                If presenter Is Nothing Then Return Nothing
                Return TryCast(presenter.SelectedProfile, PrintProfileSection)
            End Get
        End Property

        ''' <summary>
        ''' One row per document of the active document's structure, the top one first. Rows below
        ''' the top are left unchecked when the batch profile says so.
        ''' </summary>
        Public Overrides Function Update(token As CancellationToken, Optional onCompleted As Action = Nothing) As Task
            ClearItems()
            Dim root = Mode.ActiveDocument
            If root IsNot Nothing Then
                If Columns.Count = 0 Then ReloadColumns()
                AddRow(Nothing, 0, root.ToBomRow(), token)
                UpdateCounts(token)
            End If
            onCompleted?.Invoke()
            Return Task.CompletedTask
        End Function

        Private Sub AddRow(parent As ItemItemPresenter, level As Integer, row As BomRow, token As CancellationToken)
            If row Is Nothing OrElse token.IsCancellationRequested Then Return
            Dim item As New Item(Nothing, row.Key, row, Nothing, Nothing, Nothing)
            Dim rowPresenter As New ItemItemPresenter(Me, parent, level, item, Brushes.White)
            Dim checkComponents = Profile Is Nothing OrElse Not Profile.DoNotCheckComponentsByDefault
            rowPresenter.IsChecked = parent Is Nothing OrElse checkComponents
            If parent Is Nothing Then
                AddItem(rowPresenter)
            Else
                parent.AddChild(rowPresenter, Nothing)
            End If
            rowPresenter.GenerateOutputPresenters()
            For Each child In row.Children
                AddRow(rowPresenter, level + 1, child, token)
            Next
        End Sub

        ''' <summary>
        ''' Writes each row's print count (its quantity in the structure times the mode's count
        ''' multiplier) into the batch profile's total count variable.
        ''' </summary>
        Friend Sub UpdateCounts(token As CancellationToken)
            Dim countVariable = If(Profile Is Nothing, Nothing, Profile.TotalCountVariable)
            If countVariable Is Nothing Then Return
            Dim multiplier = If(ModePresenter Is Nothing, 1, ModePresenter.CountMultiplier)
            For Each row In EnumerateItems().OfType(Of ItemItemPresenter)()
                If token.IsCancellationRequested Then Return
                Dim item = row.Item
                If item Is Nothing OrElse item.InternalBomRow Is Nothing OrElse Not item.HasVariable(countVariable.Id) Then Continue For
                item.Variable(countVariable.Id).Value = CStr(item.InternalBomRow.Count * multiplier)
                row.Update()
            Next
        End Sub

        Friend Sub ReloadColumns()
            DoUpdateColumns(Profile)
        End Sub

        ''' <summary>
        ''' The columns of the batch profile: its variable columns, then one column per output.
        ''' </summary>
        Friend Sub DoUpdateColumns(profile As PrintProfileSection)
            Columns.Clear()
            If profile IsNot Nothing Then
                For Each columnDefinition In profile.FindChildren(Of VariableColumnSection)()
                    Columns.Add(columnDefinition.Id, New VariableColumnPresenter(Me, columnDefinition))
                Next
                For Each output In profile.FindChildren(Of PrintModeOutputSection)()
                    Columns.Add(output.Id, New PrintModeOutputColumnPresenter(Me, output))
                Next
            End If
            RaiseEvent ColumnsUpdated(Me, EventArgs.Empty)
        End Sub

        Private Function RowsOf(itemList As IEnumerable(Of Item)) As IEnumerable(Of ItemItemPresenter)
            Dim items = New HashSet(Of Item)(itemList)
            Return EnumerateItems().OfType(Of ItemItemPresenter)().Where(Function(r) items.Contains(r.Item)).ToList()
        End Function

        ''' <summary>
        ''' Processes (prints, exports) the rows of the items only: they are checked, the other rows
        ''' unchecked, and a new batch is run.
        ''' </summary>
        Private Function PrintItemsAsync(progressPresenter As IProgressPresenter, itemList As IEnumerable(Of Item)) As Task
            Dim rows = RowsOf(itemList)
            For Each row In EnumerateItems()
                row.IsChecked = rows.Contains(row)
            Next
            progressPresenter?.StartProgress()
            Try
                ModePresenter?.StartBatch()
            Finally
                progressPresenter?.EndProgress()
            End Try
            Return Task.CompletedTask
        End Function

        ''' <summary>
        ''' Shows the rows of the items as they are after the batch: their values, their outputs and
        ''' the counts.
        ''' </summary>
        Private Sub HardCodedUpdate(progressPresenter As IProgressPresenter, itemList As IEnumerable(Of Item))
            For Each row In RowsOf(itemList)
                If progressPresenter IsNot Nothing Then progressPresenter.Message = row.Id
                row.GenerateOutputPresenters()
                row.Update()
            Next
            UpdateCounts(CancellationToken.None)
        End Sub

    End Class

End Namespace
