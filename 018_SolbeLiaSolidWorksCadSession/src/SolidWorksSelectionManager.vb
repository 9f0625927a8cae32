Imports Microsoft.VisualBasic
Imports System
Imports System.Diagnostics
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces
Imports SolbeLia.Interfaces.Cad
Imports SW = SolidWorks.Interop.sldworks
Imports SwConst = SolidWorks.Interop.swconst
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolbeLia.Cad.Document
Imports SolbeLia.Library.Common
Imports System.Timers
Imports SelectionType = SolbeLia.Interfaces.Cad.SelectionType
Imports ISelectionInfo = SolbeLia.Interfaces.Cad.ISelectionInfo

Namespace SolbeLia.SolidWorks.CadSession

	''' <summary>
	''' Summary description for SelectionManager. 
	''' </summary>
	<System.CLSCompliant(False)> _
	Partial Public Class SolidWorksSelectionManager
		Inherits SelectionManager

#Region " Constructor "

		Public Sub New(ByVal document As SW.ModelDoc2, ByVal selectionFilter As SelectionType)
			MyBase.New(selectionFilter)
			_updateTimer = New Timer(CDbl(_selectionDelay))
			_clearTimer = New Timer(CDbl(_selectionDelay))
			Me.Document = document
			' Document is set after the timers exist, and UpdateSelections then loads anything
			' already selected in it.
			Me.SelectTopLevelDocumentIfNothingIsSelected = False
			Me.UpdateSelections()
		End Sub

#End Region

#Region " Private "
		Private _modelDoc As SW.ModelDoc2
		Private _currentModelName As String
		Private _part As SW.PartDoc
		Private _assembly As SW.AssemblyDoc
		Private _drawing As SW.DrawingDoc
		Private _selectionManager As SW.SelectionMgr
		Private _previousSelectionCount As Integer = 0

		''' <summary>
		''' The improvements to multiple component selection in version 2006
		''' causes duplicate selection in the initial batch of selections
		''' after the user clears all selections.
		''' 
		''' This timer will delay the processing of selections until the batch
		''' has completed processing, which appears to be about 100 msec.
		''' </summary>
		Private WithEvents _updateTimer As Timer
		Private WithEvents _clearTimer As Timer
		Private _delaySelection As Boolean
		Private _selectionDelay As Integer = 125

		Private _selectTopLevelDocumentIfNothingIsSelected As Boolean
		Private _handlersAttached As Boolean = False
		Private _alreadyUpdatingSelections As Boolean = False
		Private _alreadyClearingSelections As Boolean = False
		Private _selectionInfoProvider As SelectionInfoProvider = New SelectionInfoProvider()

#End Region

#Region " Public Properties "

		''' <summary>
		''' Sets whether selection change events are delayed to see if there are additional
		''' selection changes. This layer of abstraction prevents spurious (multiple) events
		''' from been acted on.
		''' Default: True for DrawingDoc; False for all other document types.
		''' This value is reset whenever the Document property is set.
		''' </summary>
		Public Property DelaySelection() As Boolean
			Get
				Return _delaySelection
			End Get
			Set(ByVal value As Boolean)
				' The Document setter overwrites this, so set it after assigning a document.
				_delaySelection = value
			End Set
		End Property

		''' <summary>
		''' Sets or gets the length of time (in milliseconds) between the initiation of 
		''' a selection change and the raising of an on selection change event. Default 
		''' value is 125 mS.
		''' </summary>
		Public Property SelectionDelay() As Integer
			Get
				Return _selectionDelay
			End Get
			Set(ByVal value As Integer)
				' Zero or negative is rejected. The existing timers keep their Elapsed handlers
				' and any pending tick when the interval changes.
				If value <= 0 Then
					Throw New ArgumentOutOfRangeException("Argument should be greater than zero.")
				End If
				_selectionDelay = value
				_updateTimer.Interval = CDbl(_selectionDelay)
				_clearTimer.Interval = CDbl(_selectionDelay)
			End Set
		End Property

		''' <summary>
		''' Gets or sets whether the selection manager will keep track of the top level
		''' document when nothing is selected. 
		''' Set to false by default.
		''' </summary>
		Public Property SelectTopLevelDocumentIfNothingIsSelected() As Boolean
			Get
				Return _selectTopLevelDocumentIfNothingIsSelected
			End Get
			Set(ByVal value As Boolean)
				_selectTopLevelDocumentIfNothingIsSelected = value
			End Set
		End Property
#End Region

#Region " SolidWorks Selection Manager Calls "

		Friend Property Document() As SW.ModelDoc2
			Get
				Return _modelDoc
			End Get
			Set(ByVal Value As SW.ModelDoc2)
				If (_modelDoc IsNot Nothing) Then
					' Timers only run when delaying, so stopping them here keeps a late tick from
					' acting on the next document.
					If (_delaySelection = True) Then
						If (_clearTimer.Enabled = True) Then
							_clearTimer.Stop()
						End If
						If (_updateTimer.Enabled = True) Then
							_updateTimer.Stop()
						End If
					End If
					RemoveHandlers()
					_modelDoc = Nothing
					_selectionManager = Nothing
					_part = Nothing
					_assembly = Nothing
					_drawing = Nothing
					_previousSelectionCount = 0
					_currentModelName = String.Empty
				End If
				_modelDoc = Value
				If (_modelDoc IsNot Nothing) Then
					_currentModelName = _modelDoc.GetTitle()
					' This overwrites any DelaySelection set earlier. Drawings are delayed, all
					' other types are processed at once.
					Select Case _modelDoc.GetType()
						Case CInt(SwConst.swDocumentTypes_e.swDocDRAWING)
							_delaySelection = True
						Case Else
							_delaySelection = False
					End Select

					Try
						_selectionManager = _modelDoc.SelectionManager
						' Seeds the count so the first notification compares against what is
						' already selected. If this throws, _selectionManager may stay Nothing,
						' and UpdateSelections then does nothing.
						_previousSelectionCount = _selectionManager.GetSelectedObjectCount
					Catch e As Exception
						UnhandledException(e)
					End Try
				End If
			End Set
		End Property

		''' <summary>
		''' Clear all selections if and only if the modeler event notifies the selection manager
		''' to clear selections and the potentially erroneous sequence of clears is completed 
		''' (if occurs). The second clear is a refresh of highlighted (selected) items and may
		''' or may not occur. This potentially spurious event (notification) forces the manager
		''' to wait a bit before posting the notification to the manager clients.
		''' </summary>
		Private Function ClearSelectionsNotify() As Integer
			If (IsEnabled = False) Then Return 0
			Try
				' A mark of -1 counts selections of any mark.
				Dim selectionCount As Integer = _selectionManager.GetSelectedObjectCount2(-1)
				Trace.WriteLine(String.Format("*** Clear selections: New count = {0}, old count={1}", selectionCount, _previousSelectionCount))
				' A clear is acted on only when the document now has nothing selected and had
				' something before. A repeated clear with a count already at zero is ignored.
				If (selectionCount > 0) Then Return 0
				If (_previousSelectionCount = selectionCount) Then Return 0
				_previousSelectionCount = 0
				' Restarting the timer on every clear means a burst of clears produces one
				' ClearSelections, 125 ms (by default) after the last one.
				If (_delaySelection = True) Then
					If (_clearTimer.Enabled = True) Then _clearTimer.Stop()
					_clearTimer.Start()
				Else
					Me.ClearSelections()
				End If
			Catch e As Exception
				UnhandledException(e)
			End Try
			Return 0
		End Function

		''' <summary>
		''' Check for a new selections and forward notification to manager clients if they
		''' exist. This potentially spurious event forces the manager
		''' to wait a bit before posting the notification to the manager clients.
		''' </summary>
		Private Function NewSelectionNotify() As Integer
			If (IsEnabled = False) Then Return 0
			Try
				Dim selectionCount As Integer = _selectionManager.GetSelectedObjectCount2(-1)
				Trace.WriteLine(String.Format("*** New selections: New count = {0}, old count={1}", selectionCount, _previousSelectionCount))
				' Only a change in the non-zero count triggers an update. Zero is left to
				' ClearSelectionsNotify.
				If (selectionCount = 0) Then Return 0
				If (_previousSelectionCount = selectionCount) Then Return 0
				_previousSelectionCount = selectionCount
				If (_delaySelection = True) Then
					' A pending clear is cancelled because the update that follows removes stale
					' items itself.
					If (_clearTimer.Enabled = True) Then _clearTimer.Stop()
					If (_updateTimer.Enabled = True) Then _updateTimer.Stop()
					_updateTimer.Start()
				Else
					Me.UpdateSelections()
				End If
			Catch e As Exception
				UnhandledException(e)
			End Try
			Return 0
		End Function

		Private Function DestroyNotify() As Integer
			Try
				' The document is going away, so items are dropped without a SelectionsClearedFeed
				' before the document is detached.
				ClearSelectionsCore(False)
				Me.Document = Nothing
			Catch e As Exception
				UnhandledException(e)
			End Try
			Return 0
		End Function

		Private Sub UpdateSelections()
			' The flag guards against re-entry. Handlers stay detached while Selections is edited,
			' so the Add/Remove calls below are not pushed back to the document.
			If _alreadyUpdatingSelections Then Return
			If Selections Is Nothing Then Return
			If _selectionManager Is Nothing Then Return
			Try
				_alreadyUpdatingSelections = True
				RemoveHandlers()
				' Returning here still runs the Finally block, so handlers are re-attached.
				If _modelDoc Is Nothing Then Return

				' stillSelectedSelections starts as every stored item, and each item still found
				' in the document is struck off, so what remains was deselected. Matching relies
				' on ISelectionInfo equality, since each pass builds new info objects.
				Dim currentSelections() As ISelectionInfo = Selections.ToArray
				Dim stillSelectedSelections As List(Of ISelectionInfo) = New List(Of ISelectionInfo)(currentSelections)
				Dim newSelections As List(Of ISelectionInfo) = New List(Of ISelectionInfo)
				Dim selection As ISelectionInfo = Nothing

				'==================================================
				' DrawingDoc selected objects start at index 2;
				' all other document types start at index 1
				'==================================================
				Dim startIndex As Integer = 1
				Dim selectionCount As Integer = _selectionManager.GetSelectedObjectCount2(-1)
				If _modelDoc IsNot Nothing Then
					If _modelDoc.GetType = CInt(SwConst.swDocumentTypes_e.swDocDRAWING) Then
						' In a drawing with more than one item selected, a drawing view in slot 1
						' is skipped. For example, a view plus two edges gives a count of 3, and
						' only indices 2 and 3 are read.
						If selectionCount > 1 And _selectionManager.GetSelectedObjectType3(1, -1) = CInt(SwConst.swSelectType_e.swSelDRAWINGVIEWS) Then
							startIndex = 2
						End If
					End If
				End If

				' Selection indices are 1-based and include the count.
				For i As Integer = startIndex To selectionCount
					selection = Nothing

					'===========================================
					' BUG: 46285
					' There is sometimes an AccessViolationException when creating selection info
					'===========================================
					Try
						selection = CreateSelectionInfo(i)
					Catch ex As AccessViolationException
						Trace.TraceError("CreateSelectionInfo threw AccessViolationException when creating selection info. Did not add the selection to selections.", Me.GetType.Name)
					End Try
					'==========================================

					If selection IsNot Nothing Then
						If Selections.Contains(selection) Then
							stillSelectedSelections.Remove(selection)
						Else
							' Only newly seen items are checked against SelectionFilter. Items
							' already stored are kept even if they no longer pass the filter.
							If (selection.Type And SelectionFilter) > 0 Then
								newSelections.Add(selection)
							End If
						End If
					End If
				Next

				' Removals are reported before additions.
				For Each removedSelection As ISelectionInfo In stillSelectedSelections
					RemoveSelection(removedSelection)
					NotifyOnNext(New SelectionRemovedFeed(Me, removedSelection))
				Next

				For Each addedSelection As ISelectionInfo In newSelections
					AddSelection(addedSelection)
					NotifyOnNext(New SelectionAddedFeed(Me, addedSelection))
				Next

				' The top-level document is added without a SelectionAddedFeed.
				If SelectTopLevelDocumentIfNothingIsSelected AndAlso Selections.Count = 0 Then
					selection = CreateSelectionInfoForTopLevelDocument()
					If selection IsNot Nothing Then
						AddSelection(selection)
					End If
				End If

			Finally
				_alreadyUpdatingSelections = False
				AddHandlers()
			End Try
		End Sub

		Public Overrides Sub Update()
			MyBase.Update()
			UpdateSelections()
		End Sub

		Public Overrides Sub ReApplyAllSelections()
			ReApplySelections()
		End Sub

		''' <summary>
		''' Handlers are detached before the document references are dropped.
		''' </summary>
		Public Sub Terminate()
			RemoveHandlers()
			_modelDoc = Nothing
			_part = Nothing
			_assembly = Nothing
			_drawing = Nothing
		End Sub

		Private Sub ReApplySelections()
			If Not IsEnabled Then Return
			If Selections Is Nothing Then Return
			If _modelDoc Is Nothing Then Return

			Try
				RemoveHandlers()
				' The document selection is emptied and then rebuilt from Selections so the two
				' match. Handlers are detached so these changes are not handled as new selection
				' events.
				_modelDoc.ClearSelection2(True)

				For Each selection As ISelectionInfo In Selections.ToArray
					ReApplySelection(selection, True)
				Next
			Finally
				AddHandlers()
			End Try

		End Sub

		Private Sub ReApplySelection(ByVal selection As ISelectionInfo, ByVal selectionValue As Boolean)
			If selection.NativeIdentifier Is Nothing Then Return

			Try
				Dim identifier As New NativeIdentifier(selection.NativeIdentifier)
				' The referenced object may be of another kind. Each branch casts and does nothing
				' on a mismatch.
				Dim referencedObject As Object = _modelDoc.Extension.GetObjectByPersistReference3(identifier.Data, Nothing)
				Dim selectData As SelectData = _selectionManager.CreateSelectData
				' Only the type bits in this mask choose a branch. A masked value that matches no
				' case, or that combines several cases, leaves the document untouched.
				Dim appliedSelectionType As SelectionType = &H1E2 ' 482   NOTE SelectionType.DrawingView = &H400   Is not a SW defined selection type

				Select Case (selection.Type And appliedSelectionType)
					Case SelectionType.Parameter
						' Bug 61188: This is for the case where WCS (or CS) selection fails and we default to dimension text.
						Dim dimension As DisplayDimension = TryCast(referencedObject, DisplayDimension)
						If dimension IsNot Nothing Then
							Dim annotation As SW.Annotation = dimension.GetAnnotation
							If selectionValue Then
								' True appends to the current selection, so other re-applied items
								' stay selected.
								annotation.Select3(True, selectData)
							Else
								annotation.DeSelect()
							End If
						End If
					Case SelectionType.GeometricEntity
						Dim modelEntity As SW.Entity = TryCast(referencedObject, SW.Entity)
						If modelEntity IsNot Nothing Then
							If selectionValue Then
								modelEntity.Select4(True, selectData)
							Else
								modelEntity.DeSelect()
							End If
						End If
					Case SelectionType.Component
						Dim component As SW.Component = TryCast(referencedObject, SW.Component)
						If component IsNot Nothing Then
							If selectionValue Then
								component.Select(True)
							Else
								component.DeSelect()
							End If
						End If
					Case SelectionType.Feature
						Dim feature As SW.Feature = TryCast(referencedObject, SW.Feature)
						If feature IsNot Nothing Then
							If selectionValue Then
								feature.Select2(True, 0)
							Else
								feature.DeSelect()
							End If
						End If
				End Select
			Catch e As Exception
				UnhandledException(e)
			End Try
		End Sub

		Private Sub AddSelection(ByVal selection As ISelectionInfo)
			' Off the dispatcher thread, the add is posted and happens later, after the caller has
			' returned and possibly after handlers are re-attached.
			If CheckAccess() Then
				If Selections IsNot Nothing Then
					Selections.Add(selection)
				End If
			Else
				Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal, New Action(Of ISelectionInfo)(AddressOf AddSelection), selection)
			End If
		End Sub

		Private Sub RemoveSelection(ByVal selection As ISelectionInfo)
			If CheckAccess() Then
				If Selections IsNot Nothing Then
					Selections.Remove(selection)
				End If
			Else
				Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal, New Action(Of ISelectionInfo)(AddressOf RemoveSelection), selection)
			End If
		End Sub

		Public Overrides Sub ClearSelections()
			ClearSelectionsCore(True)
		End Sub

		Private Sub ClearSelectionsCore(ByVal notify As Boolean)
			' Clearing runs only on the dispatcher thread. The notify flag is carried with the
			' posted call.
			If CheckAccess() Then
				If _alreadyClearingSelections Then Return
				If Selections Is Nothing Then Return
				Try
					_alreadyClearingSelections = True
					RemoveHandlers()
					' A snapshot is taken because RemoveSelection changes the collection being
					' walked.
					Dim selectionArray As ISelectionInfo() = Selections.ToArray()
					For Each removedSelection As ISelectionInfo In selectionArray
						RemoveSelection(removedSelection)
					Next
					' The cleared feed is raised only when something was actually removed and
					' notify is True.
					If selectionArray.Count > 0 And notify Then
						NotifyOnNext(New SelectionsClearedFeed("Selections cleared...", Me))
					End If
				Finally
					_alreadyClearingSelections = False
					AddHandlers()
				End Try
			Else
				Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal, New Action(Of Boolean)(AddressOf ClearSelectionsCore), notify)
			End If
		End Sub

		Private Function CreateSelectionInfoForTopLevelDocument() As ISelectionInfo
			Dim parameters As SelectionParameters = New SelectionParameters()
			Dim path As String = _modelDoc.GetPathName
			If path.Equals(String.Empty) Then
				path = _modelDoc.GetTitle
				If System.IO.Path.GetExtension(path).Equals(String.Empty) Then
					Select Case _modelDoc.GetType
						Case CInt(SwConst.swDocumentTypes_e.swDocPART)
							path += ".SLDPRT"
						Case CInt(SwConst.swDocumentTypes_e.swDocASSEMBLY)
							path += ".SLDASM"
						Case CInt(SwConst.swDocumentTypes_e.swDocDRAWING)
							path += ".SLDDRW"
					End Select
				End If
			End If

			parameters.NativeIdentifier = Nothing
			parameters.SelectedObject = Nothing
			parameters.ModelDoc = _modelDoc
			parameters.SelectedObjectsComponent = Nothing
			parameters.SwSelectionType = -1

			Return _selectionInfoProvider.CreateSelectionInfo(SelectionFilter, parameters)
		End Function

		Private Function CreateSelectionInfo(ByVal index As Integer) As ISelectionInfo
			If _modelDoc Is Nothing Then Return Nothing

			Dim selectedObject As Object = _selectionManager.GetSelectedObject6(index, -1)
			Dim selectedObjectType As SwConst.swSelectType_e = CType(_selectionManager.GetSelectedObjectType(index), SwConst.swSelectType_e)
			Dim selectedObjectsComponent As Component2 = Nothing
			Dim selectedObjectsDrawingView As SW.View = _selectionManager.GetSelectedObjectsDrawingView2(index, -1)

			If _modelDoc.GetType = CInt(SwConst.swDocumentTypes_e.swDocDRAWING) Then
				'==============================================================================
				' WORKAROUND: 
				' returned component may be null; in this case set the selected objects
				' component to the selected objects drawing view root components component.
				' (This can happen when drawing view is selected (scope) and an object within
				' the drawing view is selected; when the drawing view is unselected,
				' the root level component of the actual drawing view remains selected if
				' the drawing view is a sub-assembly view.)
				'==============================================================================
				Dim selectedObjectsDrawingComponent As DrawingComponent = DirectCast(_selectionManager.GetSelectedObjectsComponent2(index), DrawingComponent)
				If selectedObjectsDrawingComponent IsNot Nothing Then
					selectedObjectsComponent = selectedObjectsDrawingComponent.Component
					If selectedObjectsComponent Is Nothing Then
						If selectedObjectsDrawingView IsNot Nothing Then
							selectedObjectsDrawingComponent = selectedObjectsDrawingView.RootDrawingComponent
							If selectedObjectsDrawingComponent IsNot Nothing Then
								selectedObjectsComponent = selectedObjectsDrawingComponent.Component
							End If
						End If
					End If
				End If

				'==============================================================================
			Else
				selectedObjectsComponent = DirectCast(_selectionManager.GetSelectedObjectsComponent3(index, -1), Component2)
			End If

			Dim selectionParameters As SelectionParameters = New SelectionParameters()
			selectionParameters.SelectedObject = selectedObject
			selectionParameters.ModelDoc = _modelDoc
			selectionParameters.SelectedObjectsComponent = selectedObjectsComponent
			selectionParameters.SwSelectionType = selectedObjectType
			selectionParameters.SelectedObjectsDrawingView = selectedObjectsDrawingView
			Dim identifier As NativeIdentifier = Nothing
			Try
				Dim id As Array = Nothing
				id = _modelDoc.Extension.GetPersistReference3(selectedObject)
				If id IsNot Nothing Then
					identifier = New NativeIdentifier(id)
				End If
			Catch ex As Exception
				Trace.TraceError("Exception when resolving native identifier for " & CInt(selectedObjectType), Me.GetType.Name)
			End Try
			selectionParameters.NativeIdentifier = identifier
			Return _selectionInfoProvider.CreateSelectionInfo(SelectionFilter, selectionParameters)
		End Function

		Protected Overrides Sub OnSelectionsChanged(ByVal e As System.EventArgs)
			MyBase.OnSelectionsChanged(e)
			' A replaced Selections collection is pushed to the document in full.
			ReApplySelections()
		End Sub

#End Region

#Region " Hooks "

		''' <summary>
		''' Added items are selected in the document and removed items are deselected. Handlers are
		''' detached so this does not loop back.
		''' </summary>
		Private Sub Selections_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
			Try
				RemoveHandlers()
				If e.NewItems IsNot Nothing Then
					For Each item As ISelectionInfo In e.NewItems
						ReApplySelection(item, True)
					Next
				End If
				If e.OldItems IsNot Nothing Then
					For Each item As ISelectionInfo In e.OldItems
						ReApplySelection(item, False)
					Next
				End If
			Finally
				AddHandlers()
			End Try
		End Sub

		Protected Overrides Sub OnPropertyChanging(ByVal e As System.ComponentModel.PropertyChangingEventArgs)
			Select Case e.PropertyName
				Case "Selections"
					If Selections IsNot Nothing Then
						' The CollectionChanged handler moves from the old collection to the new
						' one only while handlers are attached.
						If _handlersAttached Then
							RemoveHandler Selections.CollectionChanged, AddressOf Selections_CollectionChanged
						End If
					End If
			End Select
			MyBase.OnPropertyChanging(e)
		End Sub

		Protected Overrides Sub OnPropertyChanged(ByVal e As System.ComponentModel.PropertyChangedEventArgs)
			Select Case e.PropertyName
				Case "Selections"
					If Selections IsNot Nothing Then
						If _handlersAttached Then
							AddHandler Selections.CollectionChanged, AddressOf Selections_CollectionChanged
						End If
					End If
				Case "IsEnabled"
					If IsEnabled Then
						AddHandlers()
					Else
						RemoveHandlers()
					End If
				Case "SelectionFilter"
					' The count is reset so the next notification is not skipped as unchanged.
					_previousSelectionCount = 0
					UpdateSelections()
			End Select
			MyBase.OnPropertyChanged(e)
		End Sub

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				_updateTimer.Dispose()
				_clearTimer.Dispose()
			End If
			MyBase.Dispose(disposing)
			Terminate()
		End Sub

#End Region

#Region " Error Handling "

		Private Shared Sub UnhandledException(ByVal ex As Exception)
			Trace.TraceError(String.Format("Unhandled exception occured in SelectionManager: {0}", ex.ToString()))
		End Sub

#End Region

#Region " Time out handlers "

		Private Sub _clearTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _clearTimer.Elapsed
			' Elapsed fires on a pool thread and the timer repeats by default. Stopping makes it
			' one-shot, and the work is posted to the dispatcher.
			_clearTimer.Stop()
			Me.Dispatcher.BeginInvoke(New Action(AddressOf ClearSelections))
		End Sub

		Private Sub _updateTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _updateTimer.Elapsed
			' Stopping makes it one-shot, and UpdateSelections runs on the dispatcher thread.
			_updateTimer.Stop()
			Me.Dispatcher.BeginInvoke(New Action(AddressOf Me.UpdateSelections))
		End Sub

#End Region

#Region " Visible Methods "

		''' <summary>
		''' Add "Selection of the top level document to the current 
		''' member list of selections
		''' </summary>
		Public Sub SelectTopLevelDocument()
			Dim selection As ISelectionInfo = Nothing
			selection = CreateSelectionInfoForTopLevelDocument()
			' Added without a SelectionAddedFeed, and the filter is passed to the provider rather
			' than checked here.
			If selection IsNot Nothing Then AddSelection(selection)
		End Sub

#End Region

	End Class
End Namespace
