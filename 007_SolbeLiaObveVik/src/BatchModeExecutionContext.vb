' Builds the per-row execution contexts that custom actions use in batch mode. A parent context's
' Children walks the checked item rows of the active grid tab, creating one child per row and
' flagging the first. Each child starts with its row's item as the selection. ReadResultSelections
' then swaps in the item read from the row's output file, and SaveAndClose writes it back and
' releases it. The parent owns the child list and disposes it unless it was borrowed from another
' context.
Imports SolbeLia.ObveVik.Activities.Api ' For CustomActionExecutionContext
Imports SolbeLia.Interfaces.Cad ' For Item2d

Namespace SolbeLia.ObveVik

	''' <summary>
	''' Passes True for includeUnchecked, so Children also yields rows whose check box is cleared.
	''' </summary>
	Public Class BatchModeReadingPhaseExecutionContext
		Inherits BatchModeExecutionContext
		Friend Sub New(ByVal mode As BatchMode, ByVal ref As CustomActionReferenceSection)
			MyBase.New(mode, ref, True)

		End Sub


	End Class


	Public Class BatchModeExecutionContext
		Inherits CustomActionExecutionContext ' For CustomActionExecutionContext
		Dim _IsFirstItem As Boolean
		Dim _includeUnchecked As Boolean
		Dim _mode As BatchMode
		Dim _row As TableViewItemPresenter
		Dim _document As DocumentReference
		Dim _configuration As DocumentReference

		Dim _children As IEnumerable(Of BatchModeExecutionContext)
		''' <summary>
		''' False only when the list is borrowed from a parent, so that only the parent disposes the
		''' shared children.
		''' </summary>
		Dim _disposeChildren As Boolean = True


		ReadOnly Property IsFirstItem As Boolean
			Get
				Return _IsFirstItem
			End Get
		End Property

		Friend Sub New(ByVal mode As DocumentManagerMode, ByVal reference As CustomActionReferenceSectionBase, ' For CustomActionReferenceSectionBase
			Optional ByVal includeUnchecked As Boolean = False)
			MyBase.New(reference)
			' The mode must really be a BatchMode, or this cast throws.
			_mode = CType(mode, BatchMode)
			_includeUnchecked = includeUnchecked
		End Sub

		Friend Sub New(ByVal parent As BatchModeExecutionContext, ByVal ref As CustomActionReferenceSection)
			MyBase.New(parent, ref)
			_mode = CType(parent.Mode, BatchMode)
			' Shares the parent's cached child list, which is Nothing if the parent has not fully
			' enumerated Children yet.
			_children = parent._children
			_includeUnchecked = parent._includeUnchecked
			_disposeChildren = False
		End Sub

		Protected Sub New(ByVal parent As BatchModeExecutionContext, ByVal row As TableViewItemPresenter)
			' Row contexts never include unchecked rows and start with no cached children of their
			' own.
			Me.New(CType(parent.Mode, BatchMode), parent.Reference, False)
			_row = row

			ReadOriginalSelections()
		End Sub

		Protected Sub New(ByVal parent As BatchModeExecutionContext, ByVal row As TableViewItemPresenter, ByVal isFirstItem As Boolean)
			Me.New(parent, row)
			_IsFirstItem = isFirstItem
		End Sub

		Protected ReadOnly Property IncludeUnchecked As Boolean
			Get
				Return _includeUnchecked
			End Get
		End Property

		Public Overrides ReadOnly Property Mode As DocumentManagerMode
			Get
				Return _mode
			End Get
		End Property

		Public Overrides ReadOnly Property Selections As IEnumerable(Of Item)
			Get
				Return _selections
			End Get
		End Property

		Private Sub ReadOriginalSelections()
			' Yields one item for an item row and an empty array for anything else, including no
			' row.
			If _row Is Nothing Then
				_selections = New Item() {}
			ElseIf TypeOf _row Is ItemItemPresenter Then
				Dim itemRow As ItemItemPresenter = CType(_row, ItemItemPresenter)
				_selections = New Item() {itemRow.Item}
			Else
				_selections = New Item() {}
			End If
		End Sub


		''' <summary>
		''' Needs a row, since _row is dereferenced. With directoryName "out", a proposed path
		''' "a\part.x" becomes "out\part.x". The selection stays empty unless the row is checked,
		''' the file exists and the document reads successfully.
		''' </summary>
		Friend Sub ReadResultSelections(Optional ByVal directoryName As String = Nothing)
			_selections = New Item() {}
			If _row.IsChecked AndAlso TypeOf _row Is ItemItemPresenter Then
				Dim itemRow As ItemItemPresenter = CType(_row, ItemItemPresenter)
				Dim filePath = itemRow.ProposedFullPath
				If directoryName IsNot Nothing Then
					filePath = IO.Path.Combine(directoryName, IO.Path.GetFileName(filePath))
				End If

				If IO.File.Exists(filePath) Then
					Dim configuration = If(itemRow.ReferencedConfiguration IsNot Nothing, itemRow.ReferencedConfiguration.ConfigurationName, Nothing)

					Dim document = Me.Mode.DocumentReferences.GetReference(filePath, configuration, Nothing, False)
					If document IsNot Nothing AndAlso document.Read() AndAlso document.Document IsNot Nothing Then
						_document = document
						_document.Document.OpenConnection(False)
						_bomRow = New BomRow(Me.Mode, _document)
						_item = New Item(, _bomRow.Key, _bomRow)
						_selections = New Item() {_item}
					ElseIf document IsNot Nothing AndAlso Not document.IsDisposed Then
						document.Dispose()
					End If
				End If
			End If
		End Sub


		''' <summary>
		''' Apply the item's edits first so the document save includes them, then close the
		''' connection and dispose document, item and BOM row.
		''' </summary>
		Public Sub SaveAndClose()
			Dim closeAction As Action = Sub()
				If _document IsNot Nothing Then
					If Not _document.IsDisposed Then
						_document.Document.CloseConnection()
						_document.Dispose()
					End If
					_document = Nothing
				End If
				If _item IsNot Nothing Then
					If Not _item.IsDisposed Then
						_item.Dispose()
					End If
					_item = Nothing
				End If
				If _bomRow IsNot Nothing Then
					If Not _bomRow.IsDisposed Then
						_bomRow.Dispose()
					End If
					_bomRow = Nothing
				End If
			End Sub
			' A document already disposed elsewhere cannot be saved, so only the references are
			' cleared.
			If _document IsNot Nothing AndAlso _document.IsDisposed Then
				closeAction()
				Return
			End If

			If _item IsNot Nothing Then
				_item.ApplyChanges()
			End If

			If _document IsNot Nothing Then
				_document.Save()
			End If

			closeAction()
		End Sub

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			MyBase.Dispose(disposing)
			' Borrowed lists are skipped here, because the context that built them disposes them.
			If _disposeChildren And _children IsNot Nothing Then
				For Each child In _children
					child.Dispose()
				Next
				_children = Nothing
			End If
		End Sub


		''' <summary>
		''' Lazily builds and caches the children. Later calls replay the cached contexts instead of
		''' making new ones.
		''' </summary>
		Friend Iterator Function Children() As IEnumerable(Of BatchModeExecutionContext)
			If _children Is Nothing Then
				Dim presenter = CType(Me.Mode.Presenter, BatchModePresenter)
				Dim gridPresenter = presenter.TableViewPresenter.ActiveTab.ContentPresenter
				Dim result As New List(Of BatchModeExecutionContext)
				Dim checkedItems = gridPresenter.EnumerateItems() _
					.Where(Function(tip) TypeOf tip Is ItemItemPresenter)
				If Not Me._includeUnchecked Then
					checkedItems = checkedItems.Where(Function(tip) tip.IsChecked)
				End If
				For Each itemPresenter In checkedItems
					' result.Count = 0 is true only for the first matching row, which sets
					' IsFirstItem.
					Dim context As New BatchModeExecutionContext(Me, itemPresenter, result.Count = 0)
					result.Add(context)
					Yield context
				Next
				' The list is stored only after the loop finishes, so a caller that stops early
				' leaves nothing cached.
				_children = result
			Else
				For Each context In _children
					Yield context
				Next
			End If
		End Function

	End Class

End Namespace
