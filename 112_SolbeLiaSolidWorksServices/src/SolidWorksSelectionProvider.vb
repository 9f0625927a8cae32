' Keeps a SelectionInfoCollection in step with the selection in the SolidWorks document that an
' ActiveDocumentService reports as active, and pushes changes to that collection back into
' SolidWorks. When the active model changes, the Document setter drops the old model's state and
' records a baseline selection count for the new one; the collection is then cleared and
' SelectionsChanged is raised. The notify functions compare the live selection count with that
' baseline. They either rebuild the collection at once through UpdateSelections or, for drawings,
' wait on two timers whose Elapsed handlers hand the work back to the dispatcher thread. Items
' added to or removed from the collection are selected or deselected in the model by resolving
' their persistent reference, and each such pass is bracketed by RemoveHandlers and AddHandlers.
Imports SolbeLia.Interfaces

Imports System.Collections.ObjectModel
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.ComponentModel
Imports System.Collections.Specialized
Imports System.IO
Imports System.Threading
Imports System.Windows


Partial Public Class SolidWorksSelectionProvider
    Inherits DependencyObject
    Implements ISelectionProvider, IDisposable, INotifyPropertyChanged

    ''' <summary>
    ''' Shared by every instance: the constructor increments it and Uninitialize decrements it.
    ''' </summary>
    Private Shared _livingInstances As Integer = 0
    Private Shared _nextId As Integer = 0
    ''' <summary>
    ''' Taken from the shared _nextId counter in the constructor, so the first instance gets 0, the
    ''' next 1, and so on.
    ''' </summary>
    Private _id As Integer
    Private _modelDoc As ModelDoc2
    Private _currentModelName As String
    Private _part As PartDoc
    Private _assembly As AssemblyDoc
    Private _drawing As DrawingDoc
    Private _selectionManager As SelectionMgr
    Private _previousSelectionCount As Integer = 0
    ''' <summary>
    ''' Declared WithEvents so that assigning a new Timer, as the SelectionDelay setter does, moves
    ''' the Handles clauses of the Elapsed handlers to the new instance.
    ''' </summary>
    Private WithEvents _updateTimer As System.Timers.Timer
    Private WithEvents _clearTimer As System.Timers.Timer
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Event SelectionsChanged As EventHandler Implements ISelectionProvider.SelectionsChanged
    ''' <summary>
    ''' The Document setter overwrites this from the document type, true for drawings and false
    ''' otherwise, so a value set earlier through DelaySelection lasts only until the next document
    ''' change.
    ''' </summary>
    Private _delaySelection As Boolean
    ''' <summary>
    ''' Used as the interval of both timers, so in delay mode a burst of selection notifications
    ''' closer together than 125 ms triggers a single update or clear.
    ''' </summary>
    Private _selectionDelay As Integer = 125 'ms
    Private _selectTopLevelDocumentIfNothingIsSelected As Boolean
    Private _handlersAttached As Boolean = False
    Private WithEvents _activeModelService As ActiveDocumentService

    Public Sub New(ByVal activeDocumentService As ActiveDocumentService)

        _livingInstances += 1
        _id = _nextId
        _nextId += 1
        _activeModelService = activeDocumentService
        _updateTimer = New System.Timers.Timer(_selectionDelay)
        _clearTimer = New System.Timers.Timer(_selectionDelay)
        ' Set before ChangeModelDoc so that the first UpdateSelections can fall back to the
        ' top-level document.
        SelectTopLevelDocumentIfNothingIsSelected = True
        ' Binds to whatever model is active at construction time, and after that to each
        ' ActiveModelChanged raised by the service.
        ChangeModelDoc()

    End Sub


    Public Property DelaySelection As Boolean
        Get
            Return _delaySelection
        End Get
        Set(ByVal Value As Boolean)
            _delaySelection = Value
        End Set
    End Property


    Public Property SelectionDelay As Integer
        Get
            Return _selectionDelay
        End Get
        Set(ByVal Value As Integer)
            ' Zero or a negative interval is rejected before either timer is replaced.
            If Value <= 0 Then
                Throw New ArgumentOutOfRangeException("Argument should be greater than zero.")
            End If
            _selectionDelay = Value
            ' Both timers are recreated rather than having Interval changed, so any countdown
            ' running at that moment is not carried over to the new timers.
            _updateTimer = New System.Timers.Timer(_selectionDelay)
            _clearTimer = New System.Timers.Timer(_selectionDelay)
        End Set

    End Property

    Public Property SelectTopLevelDocumentIfNothingIsSelected As Boolean
        Get
            Return _selectTopLevelDocumentIfNothingIsSelected
        End Get
        Set(ByVal Value As Boolean)
            _selectTopLevelDocumentIfNothingIsSelected = Value
        End Set
    End Property

    Friend ReadOnly Property SolidWorks As SldWorks
        Get
            Return _activeModelService.SolidWorks
        End Get
    End Property


    Friend Property Document As ModelDoc2
        Get
            Return _modelDoc
        End Get
        Set(ByVal Value As ModelDoc2)
            ' The teardown only runs when a document was attached, so assigning Nothing twice is
            ' harmless. Timers are stopped only if delay mode was on, because only that mode ever
            ' starts them.
            If Not _modelDoc Is Nothing Then
                If _delaySelection = True Then
                    If _clearTimer.Enabled Then
                        _clearTimer.Stop()
                    End If
                    If _updateTimer.Enabled Then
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
            ' After the reset, Nothing leaves every model field cleared. Otherwise the title,
            ' delay mode and baseline count are taken from the new model.
            _modelDoc = Value
            If Not _modelDoc Is Nothing Then
                _currentModelName = _modelDoc.GetTitle
                ' Drawings get debounced updates and all other document types get immediate ones,
                ' which decides the path taken by the notify functions.
                Select Case _modelDoc.GetType
                    Case swDocumentTypes_e.swDocDRAWING
                        _delaySelection = True
                    Case Else
                        _delaySelection = False
                End Select
                Try
                    ' The baseline count lets the notify functions ignore notifications that do
                    ' not change how many objects are selected. A failure here is only logged, so
                    ' _selectionManager can stay Nothing, and UpdateSelections then returns early.
                    _selectionManager = CType(_modelDoc.SelectionManager, SelectionMgr)
                    _previousSelectionCount = _selectionManager.GetSelectedObjectCount
                Catch ex As Exception
                    UnhandledException(ex)
                End Try
            End If
        End Set
    End Property

    Public ReadOnly Property SelectionCount As Integer Implements ISelectionProvider.SelectionCount
        Get
            ' Counts the items in the bound collection, not the raw SolidWorks selection, and
            ' reports 0 when no collection is bound.
            If _selections Is Nothing Then
                Return 0
            Else
                Return _selections.Count
            End If
        End Get
    End Property

    Protected Sub ChangeModelDoc()
        Trace.WriteLine("Changing ModelDoc", Me.GetType.ToString)
        Trace.Indent()
        Try
            ' Without a service the provider detaches from any model. In either case the
            ' collection is then emptied and listeners are notified, so nothing from the previous
            ' model survives.
            If _activeModelService Is Nothing Then
                Document = Nothing
            Else
                Document = _activeModelService.ActiveModel
            End If
            ClearSelections()
            OnSelectionsChanged()
        Catch ex As Exception
            UnhandledException(ex)
        Finally
            Trace.Unindent()
        End Try
        Trace.WriteLine("ModelDoc changed successfully", Me.GetType.ToString)

    End Sub

    Friend ReadOnly Property ActiveModelService As ActiveDocumentService

        Get

            Return _activeModelService

        End Get

    End Property

    ''' <summary>
    ''' Every active-model switch in the service rebinds this provider, clears the collection and
    ''' raises SelectionsChanged.
    ''' </summary>
    Private Sub _activeModelService_ActiveModelChanged(sender As Object, e As EventArgs) Handles _activeModelService.ActiveModelChanged

        ChangeModelDoc()

    End Sub

    'Handlers
    Private Function ClearSelectionsNotify() As Integer
        Try
            ' Same count comparison as NewSelectionNotify. An unchanged count ends the call;
            ' otherwise the baseline is reset to 0 and the collection is cleared, either at once
            ' or after the clear timer restarts, so that repeated notifications within the delay
            ' collapse into one clear.
            Dim count As Integer = _selectionManager.GetSelectedObjectCount2(-1)
            If _previousSelectionCount = count Then
                Return Nothing
            Else
                _previousSelectionCount = 0
                If _delaySelection = True Then
                    If _clearTimer.Enabled Then
                        _clearTimer.Stop()
                    End If
                    _clearTimer.Start()
                Else
                    ClearSelections()
                End If
            End If
        Catch ex As Exception
            UnhandledException(ex)
        Finally
            Trace.Unindent()
        End Try
        Trace.WriteLine("Selections cleared successfully", Me.GetType.Name)
    End Function

    Private Function NewSelectionNotify() As Integer

        Try
            ' Example: the baseline is 2 and the user picks a third object, so the count becomes
            ' 3. The baseline is updated to 3, and either UpdateSelections runs now or, in delay
            ' mode, a pending clear is cancelled and the update timer restarts its 125 ms
            ' countdown.
            Dim count As Integer = _selectionManager.GetSelectedObjectCount2(-1)
            If _previousSelectionCount = count Then
                Return Nothing
            Else
                _previousSelectionCount = count
                If _delaySelection = True Then
                    ' A pending clear is cancelled so that a clear notification followed quickly
                    ' by a new selection does not empty the collection after the update.
                    If _clearTimer.Enabled Then
                        _clearTimer.Stop()
                    End If
                    If _updateTimer.Enabled Then
                        _updateTimer.Stop()
                    End If
                    _updateTimer.Start()
                Else
                    UpdateSelections()
                End If
            End If
        Catch ex As Exception
            UnhandledException(ex)
        Finally
            Trace.Unindent()
        End Try
        Trace.WriteLine("Selections updated successfully", Me.GetType.Name)
    End Function

    ''' <summary>
    ''' Empties the collection and detaches from the destroyed model through the Document setter,
    ''' which stops timers and resets the baseline.
    ''' </summary>
    Private Function DestroyNotify() As Integer
        Trace.Write("Document is destroyed")
        Try
            ClearSelections()
            Me.Document = Nothing
        Catch ex As Exception
            UnhandledException(ex)
        End Try
    End Function

    'Selections 
    Private Sub UpdateSelections()
        ' The reentrancy flag stops a nested call, for example one triggered by collection changes
        ' made inside this method, from rebuilding the collection while it is already being
        ' rebuilt.
        If _alreadyUpdatingSelections Then
            Return
        End If
        If _selections Is Nothing Then
            Return
        End If
        If _selectionManager Is Nothing Then
            Return
        End If
        Trace.WriteLine("Updating Selections Collection", Me.GetType.Name)
        Trace.Indent()

        Try
            _alreadyUpdatingSelections = True
            RemoveHandlers()


            ' Every current item starts as a removal candidate. Each item still selected in
            ' SolidWorks is struck from that list, so what remains is exactly what was deselected.
            Dim selectionsArray = _selections.ToArray
            Dim selectionsToRemove As New List(Of ISelectionInfo)(selectionsArray)
            Dim selectionsToAdd As New List(Of ISelectionInfo)
            Dim selectionInfo As ISelectionInfo = Nothing
            ' SolidWorks selection indices start at 1, so the loop below runs from 1 to the raw
            ' count.
            Dim actualSelectionStartIndex As Integer = 1
            Dim rawSelectedObjectCount As Integer = _selectionManager.GetSelectedObjectCount2(-1)
            If _modelDoc.GetType = CInt(swDocumentTypes_e.swDocDRAWING) Then
                ' In a drawing whose first selected item is a drawing view, and where more is
                ' selected, that view is skipped. Example: raw count 3 with item 1 a view, so only
                ' items 2 and 3 are processed.
                If rawSelectedObjectCount > 1 And _selectionManager.GetSelectedObjectType3(1, -1) = swSelectType_e.swSelDRAWINGVIEWS Then
                    actualSelectionStartIndex = 2
                End If
            End If
            Dim i As Integer
            'Collections cant be modified during enumeration so we use a temp Array

            For i = actualSelectionStartIndex To rawSelectedObjectCount
                selectionInfo = Nothing
                Try
                    ' An access violation from the interop layer skips only that one item. Other
                    ' exceptions leave the method through the Finally block.
                    selectionInfo = CreateSelectionInfo(i)
                Catch ex As System.AccessViolationException
                    Trace.WriteLine("CreateSelectionInfo threw AccessViolationException when creating selection info. Did not add the selection to selections.")

                End Try
                If Not selectionInfo Is Nothing Then
                    ' Items already in the collection are kept as they are. Whether an item counts
                    ' as already present depends on how ISelectionInfo instances compare for
                    ' equality in the collection.
                    If _selections.Contains(selectionInfo) Then
                        selectionsToRemove.Remove(selectionInfo)
                    Else
                        ' The filter is a bit mask. With the default filter of -1 every bit is
                        ' set, so any type with a positive flag, for example 4, gives 4 And -1 =
                        ' 4, which is greater than 0, and is added.
                        If (selectionInfo.Type And _selectionFilter) > 0 Then
                            selectionsToAdd.Add(selectionInfo)
                        End If
                    End If
                End If
            Next

            ' Removals run before additions, so the emptiness check below sees the final contents.
            For Each selToRemove In selectionsToRemove
                RemoveSelection(selToRemove)
            Next

            For Each selToAdd In selectionsToAdd
                AddSelection(selToAdd)
            Next

            ' When nothing survives the filter, the document itself stands in as the selection so
            ' the collection is not left empty.
            If SelectTopLevelDocumentIfNothingIsSelected Then
                If _selections.Count = 0 Then
                    selectionInfo = CreateSelectionInfoForTopLevelDocument()
                    If Not selectionInfo Is Nothing Then
                        AddSelection(selectionInfo)
                    End If
                End If
            End If


        Finally
            ' The flag is reset and handlers are restored in Finally, so an exception part-way
            ' through cannot leave the provider locked out of later updates.
            _alreadyUpdatingSelections = False
            Trace.Unindent()
            AddHandlers()
        End Try
        Trace.WriteLine("Selections Collection updated successfully", Me.GetType.Name)
    End Sub

    ''' <summary>
    ''' Detaches from the model and the service but keeps the collection. Because the service field
    ''' becomes Nothing, a later ChangeModelDoc would only clear the document.
    ''' </summary>
    Public Sub Uninitialize() Implements ISelectionProvider.Uninitialize
        RemoveHandlers()
        _modelDoc = Nothing
        _part = Nothing
        _assembly = Nothing
        _drawing = Nothing
        _activeModelService = Nothing
        _livingInstances -= 1

    End Sub

    Private _alreadyUpdatingSelections As Boolean = False
    Private _alreadyClearingSelections As Boolean = False
    Private _selectionInfoProvider As New SelectionInfoProvider

    ''' <summary>
    ''' Pushes every item in the collection back into the SolidWorks selection. This is called at
    ''' the end of OnSelectionsChanged, and it does nothing while the provider is disabled or has no
    ''' collection or document.
    ''' </summary>
    Private Sub ReApplySelections()

        If _isEnabled = False Then
            Return
        End If

        If _selections Is Nothing Then
            Return
        End If

        If _modelDoc Is Nothing Then
            Return
        End If

        ' The model is refreshed from the service before any object lookup. If the service has no
        ' active model, the document is dropped and nothing is reselected.
        If Not _activeModelService Is Nothing AndAlso Not _activeModelService.ActiveModel Is Nothing Then
            _modelDoc = _activeModelService.ActiveModel
        Else
            _modelDoc = Nothing
            Return
        End If

        Trace.WriteLine("Re-Applying Selections")
        Trace.Indent()
        Try
            RemoveHandlers()

            ' Iterates over a snapshot array so that changes to the collection during reselection
            ' cannot break the enumeration.
            For Each selection In _selections.ToArray
                ReApplySelection(selection, True)
            Next


        Finally
            AddHandlers()
            Trace.Unindent()
        End Try
        Trace.WriteLine("Selections re-applied successfully")
    End Sub
    ''' <summary>
    ''' Resolves the stored persistent reference back to a live SolidWorks object and then selects
    ''' it (selectionValue True) or deselects it (False) according to its SelectionType. Items
    ''' without a NativeIdentifier are skipped.
    ''' </summary>
    Private Sub ReApplySelection(ByVal selection As ISelectionInfo, ByVal selectionValue As Boolean)
        If _modelDoc Is Nothing Then Return

        If Not selection.NativeIdentifier Is Nothing Then
            Try
                Dim swError As Integer
                Dim identifier As New NativeIdentifier(selection.NativeIdentifier)
                ' The lookup error code is not checked. If the object cannot be resolved, the
                ' casts below yield Nothing and selectionResult stays False.
                Dim selObject As Object = _modelDoc.Extension.GetObjectByPersistReference3(identifier.Data, swError)
                Trace.WriteLine(String.Format("Trying to re-apply selection {0}", selection))

                Dim multiSelect As Boolean
                Dim selectionResult As Boolean = False
                Dim swSelData As SelectData = _selectionManager.CreateSelectData
                ' When the collection holds more than one item, each reselection is made with the
                ' append flag set, so it adds to the existing SolidWorks selection instead of
                ' replacing it.
                multiSelect = (SelectionCount > 1)

                ' Only parameter (display dimension), geometric entity, component and feature
                ' types are reselected. Any other type falls through with selectionResult False
                ' and is only traced.
                Select Case selection.Type
                    Case SelectionType.Parameter
                        Dim selectedDimension As DisplayDimension = TryCast(selObject, DisplayDimension)
                        If Not selectedDimension Is Nothing Then
                            Dim swAnno As Annotation = selectedDimension.GetAnnotation

                            If selectionValue Then
                                selectionResult = swAnno.Select3(multiSelect, swSelData)
                            Else
                                selectionResult = swAnno.DeSelect
                            End If
                        End If
                    Case SelectionType.GeometricEntity

                        Dim selectedEntity As Entity = TryCast(selObject, Entity)
                        If Not selectedEntity Is Nothing Then
                            If selectionValue Then
                                selectionResult = selectedEntity.Select4(multiSelect, swSelData)
                            Else
                                selectionResult = selectedEntity.DeSelect
                            End If
                        End If

                    Case SelectionType.Component
                        Dim selectedComponent As Global.SolidWorks.Interop.sldworks.Component = TryCast(selObject, Global.SolidWorks.Interop.sldworks.Component)
                        If Not selectedComponent Is Nothing Then
                            If selectionValue Then
                                selectionResult = selectedComponent.Select(multiSelect)
                            Else
                                selectionResult = selectedComponent.DeSelect
                            End If
                        End If

                    Case SelectionType.Feature
                        Dim selectedFeature As Feature = TryCast(selObject, Feature)
                        If Not selectedFeature Is Nothing Then
                            If selectionValue Then
                                selectionResult = selectedFeature.Select2(multiSelect, 0)
                            Else
                                selectionResult = selectedFeature.DeSelect
                            End If
                        End If

                End Select

                If Not selectionResult Then
                    Trace.WriteLine("Selection failed")
                End If
            Catch ex As Exception
                UnhandledException(ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Collection changes have to happen on the dispatcher thread. A call from another thread, such
    ''' as a timer thread, is sent there with a blocking Invoke.
    ''' </summary>
    Private Sub AddSelection(ByVal selection As ISelectionInfo)
        If Me.CheckAccess Then
            If Not _selections Is Nothing Then
                _selections.Add(selection)
            End If
        Else
            Me.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal, New Action(Of ISelectionInfo)(AddressOf Me.AddSelection), selection)
        End If
    End Sub
    Private Sub RemoveSelection(ByVal selection As ISelectionInfo)
        If Me.CheckAccess Then
            If Not _selections Is Nothing Then
                _selections.Remove(selection)
            End If
        Else
            Me.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal, New Action(Of ISelectionInfo)(AddressOf Me.RemoveSelection), selection)
        End If
    End Sub

    ''' <summary>
    ''' Marshals itself to the dispatcher thread like AddSelection. The flag makes a nested call
    ''' return at once, and each item removed through RemoveSelection can raise its own
    ''' CollectionChanged event.
    ''' </summary>
    Public Sub ClearSelections() Implements ISelectionProvider.ClearSelections
        If Me.CheckAccess Then
            If _alreadyClearingSelections Then
                Return
            End If
            If _selections Is Nothing Then
                Return
            End If

            Try
                _alreadyClearingSelections = True
                RemoveHandlers()
                Dim selectionsArray = _selections.ToArray
                For Each selInfo In selectionsArray
                    RemoveSelection(selInfo)
                Next
            Finally
                _alreadyClearingSelections = False
                AddHandlers()

            End Try
        Else
            Me.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal, New Action(AddressOf Me.ClearSelections))
        End If
    End Sub

    ''' <summary>
    ''' Builds a selection info for the whole document, with no selected object, component or native
    ''' identifier, and with -1 as the SolidWorks selection type.
    ''' </summary>
    Private Function CreateSelectionInfoForTopLevelDocument() As ISelectionInfo
        Dim selParams As New SelectionParameters
        Dim name As String = _modelDoc.GetPathName
        If name.Equals(String.Empty) Then
            name = _modelDoc.GetTitle
            If Path.GetExtension(name).Equals(String.Empty) Then
                Select Case _modelDoc.GetType
                    Case CInt(swDocumentTypes_e.swDocPART)
                        name = name & ".SLDPRT"
                    Case CInt(swDocumentTypes_e.swDocASSEMBLY)
                        name = name & ".SLDASM"
                    Case CInt(swDocumentTypes_e.swDocDRAWING)
                        name = name & ".SLDDRW"
                End Select
            End If
        End If
        selParams.NativeIdentifier = Nothing
        selParams.SelectedObject = Nothing
        selParams.ModelDoc = _modelDoc
        selParams.SelectedObjectsComponent = Nothing
        selParams.SwSelectionType = -1
        Return _selectionInfoProvider.CreateSelectionInfo(SelectionFilter, selParams)
    End Function

    ''' <summary>
    ''' Gathers everything SolidWorks reports for the item at this 1-based index (object, type,
    ''' owning component and drawing view) and hands it to the SelectionInfoProvider together with
    ''' the current filter.
    ''' </summary>
    Private Function CreateSelectionInfo(ByVal index As Integer) As ISelectionInfo
        Dim selectedObject As Object = _selectionManager.GetSelectedObject6(index, -1)
        Dim swSelectType As swSelectType_e = _selectionManager.GetSelectedObjectType(index)
        Dim assemblyComponent As Component2 = Nothing
        Dim drawingView As View = _selectionManager.GetSelectedObjectsDrawingView2(index, -1)

        ' In a drawing, the owning assembly component is read from the DrawingComponent. For parts
        ' and assemblies it is read directly from the selection manager.
        If _modelDoc.GetType = CInt(swDocumentTypes_e.swDocDRAWING) Then
            Dim drwComponent As DrawingComponent = _selectionManager.GetSelectedObjectsComponent2(index)
            If Not drwComponent Is Nothing Then
                assemblyComponent = drwComponent.Component
                If assemblyComponent Is Nothing Then
                    If Not drawingView Is Nothing Then
                        drwComponent = drawingView.RootDrawingComponent
                    End If
                End If
            End If
        Else
            assemblyComponent = _selectionManager.GetSelectedObjectsComponent3(index, -1)
        End If


        Dim selParams As New SelectionParameters
        selParams.SelectedObject = selectedObject
        selParams.ModelDoc = _modelDoc
        selParams.SelectedObjectsComponent = assemblyComponent
        selParams.SwSelectionType = swSelectType
        selParams.SelectedObjectsDrawingView = drawingView
        Dim identifier As NativeIdentifier = Nothing
        Try
            ' Any failure while taking the persistent reference is traced and the identifier is
            ' left as Nothing. The selection info is still created, but ReApplySelection will skip
            ' it.
            Dim persistData As Array = CType(selParams.ModelDoc.Extension.GetPersistReference3(selectedObject), Array)
            If Not persistData Is Nothing Then
                identifier = New NativeIdentifier(persistData)
            End If
        Catch ex As Exception
            Trace.WriteLine("Exception when resolving native identifier for " & swSelectType)
        End Try
        selParams.NativeIdentifier = identifier
        Return _selectionInfoProvider.CreateSelectionInfo(SelectionFilter, selParams)
    End Function

    ''' <summary>
    ''' Notifies bindings for SelectionCount and Selections and then raises SelectionsChanged.
    ''' Exceptions from listeners are only logged, so the reselection pass after them still runs.
    ''' </summary>
    Protected Sub OnSelectionsChanged()

        Trace.WriteLine("Raising SelectionsChanged Event", Me.GetType.ToString)
        Try

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("SelectionCount"))
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Selections"))
            RaiseEvent SelectionsChanged(Me, EventArgs.Empty)
        Catch ex As Exception
            UnhandledException(ex)
        End Try
        ReApplySelections()
    End Sub

    Private _selections As SelectionInfoCollection

    ''' <summary>
    ''' Keeps SolidWorks in step with edits to the collection: new items are selected and removed
    ''' items are deselected, with handlers detached while this happens.
    ''' </summary>
    Private Sub Selections_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        Try
            RemoveHandlers()
            If Not e.NewItems Is Nothing Then
                For Each selection As ISelectionInfo In e.NewItems
                    ReApplySelection(selection, True)
                Next
            End If
            If Not e.OldItems Is Nothing Then
                For Each selection As ISelectionInfo In e.OldItems
                    ReApplySelection(selection, False)
                Next
            End If
        Finally
            AddHandlers()
        End Try
    End Sub

    ''' <summary>
    ''' Moves the CollectionChanged subscription from the old collection to the new one when
    ''' handlers are attached, then runs OnSelectionsChanged, which also reselects the new contents
    ''' in the model.
    ''' </summary>
    Public Property Selections As SelectionInfoCollection Implements ISelectionProvider.Selections
        Get
            Return _selections
        End Get
        Set(ByVal Value As SelectionInfoCollection)
            If Not _selections Is Nothing AndAlso _handlersAttached Then
                RemoveHandler _selections.CollectionChanged, AddressOf Selections_CollectionChanged
            End If
            _selections = Value
            If Not _selections Is Nothing AndAlso _handlersAttached Then
                AddHandler _selections.CollectionChanged, AddressOf Selections_CollectionChanged
            End If
            OnSelectionsChanged()
        End Set
    End Property

    Private _selectionFilter As SelectionType = -1
    Public Property SelectionFilter As SelectionType Implements ISelectionProvider.SelectionFilter
        Get
            Return _selectionFilter

        End Get
        Set(ByVal Value As SelectionType)
            _selectionFilter = Value

        End Set
    End Property

    Private _isEnabled As Boolean

    ''' <summary>
    ''' Only a real transition has an effect. Going from true to false detaches handlers and drops
    ''' the model; going from false to true rebinds to the service's active model and attaches
    ''' handlers, so setting the same value again changes nothing but the field.
    ''' </summary>
    Public Property IsEnabled As Boolean Implements ISelectionProvider.IsEnabled
        Get
            Return _isEnabled
        End Get
        Set(ByVal value As Boolean)
            Dim disable As Boolean = False
            Dim enable As Boolean = False
            If _isEnabled And Not value Then
                disable = True
            End If
            If Not _isEnabled And value Then
                enable = True
            End If

            _isEnabled = value

            If disable Then
                RemoveHandlers()
                _modelDoc = Nothing
            End If
            If enable Then
                Document = _activeModelService.ActiveModel
                AddHandlers()

            End If

        End Set
    End Property


#Region " IDisposable Support "
    ''' <summary>
    ''' Ensures that repeated Dispose calls run Uninitialize, and so decrement the living-instance
    ''' count, only once.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then

                Uninitialize()

            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region
    ''' <summary>
    ''' Exceptions caught across the class are sent here and only written to trace as errors, so
    ''' callers never see them.
    ''' </summary>
    Private Shared Sub UnhandledException(ByVal ex As Exception)
        Trace.TraceError(String.Format("Unhandled exception occured in SelectionManager: {0}", ex.ToString))
    End Sub

    ''' <summary>
    ''' Timer events arrive on a thread-pool thread. Each timer is stopped so it fires once per
    ''' restart, and the work is queued asynchronously to the dispatcher, which owns the collection.
    ''' </summary>
    Private Sub _clearTimer_Elapsed(sender As Object, e As System.Timers.ElapsedEventArgs) Handles _clearTimer.Elapsed
        _clearTimer.Stop()
        Trace.WriteLine("Selections are being cleared", Me.GetType.Name)
        Trace.Indent()
        Me.Dispatcher.BeginInvoke(New Action(AddressOf Me.ClearSelections))

    End Sub

    Private Sub _updateTimer_Elapsed(sender As Object, e As System.Timers.ElapsedEventArgs) Handles _updateTimer.Elapsed
        _updateTimer.Stop()
        Trace.WriteLine("Selections are being updated", Me.GetType.Name)
        Trace.Indent()
        Me.Dispatcher.BeginInvoke(New Action(AddressOf Me.UpdateSelections))

    End Sub

    ''' <summary>
    ''' Adds the document-level selection on request regardless of what is selected already, unlike
    ''' the automatic fallback in UpdateSelections, which only applies when the collection is empty.
    ''' </summary>
    Public Sub SelectTopLevelDocument() Implements ISelectionProvider.SelectTopLevelDocument
        Dim selectionInfo As ISelectionInfo = Nothing
        selectionInfo = CreateSelectionInfoForTopLevelDocument()
        If Not selectionInfo Is Nothing Then

            AddSelection(selectionInfo)

        End If
    End Sub
End Class
