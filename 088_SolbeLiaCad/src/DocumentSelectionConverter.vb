' Keeps Selections, an observable set of ISelection objects, in step with the SelectionInfos
' dependency property by resolving each ISelectionInfo through the Documents collection. Assigning
' SelectionInfos moves the CollectionChanged subscription to the new collection and runs a full
' reconciliation; later changes to that collection are applied item by item. This class changes
' Selections only through helpers that marshal to the object's dispatcher thread. Dispose detaches
' the subscription and drops Documents.
Imports System.ComponentModel
Imports System.Windows
Imports SolbeLia.Interfaces
Imports SolbeLia.Wpf
Imports SolbeLia.EnterpriseLibrary
Imports SolbeLia.Wpf.Helpers

Public Class DocumentSelectionConverter
    Inherits ThreadSafeDependencyObject
    Implements ISelectionConverter, IDisposable

#Region "Properties"

    ''' <summary>
    ''' Registered with plain metadata and no callback; change handling lives in the
    ''' OnPropertyChanged override.
    ''' </summary>
    Public Shared ReadOnly SelectionInfosProperty As DependencyProperty = _
   DependencyProperty.Register("SelectionInfos", _
              GetType(SelectionInfoCollection), _
              GetType(DocumentSelectionConverter), _
                new FrameworkPropertyMetadata() )

    Public Property SelectionInfos() As SelectionInfoCollection Implements ISelectionConverter.SelectionInfos
        Get
            Return GetValue(SelectionInfosProperty)
        End Get
        Set(value As SelectionInfoCollection)
            SetValue(SelectionInfosProperty, value)
        End Set
    End Property


    ''' <summary>
    ''' WithEvents ties _documents_CollectionChanged to whichever collection is assigned, moving the
    ''' subscription on each reassignment. It must be set before SelectionInfos changes, because
    ''' reconciliation resolves infos through it.
    ''' </summary>
    Private WithEvents _documents As DocumentCollection
    Public Property Documents() As DocumentCollection
        Get
            Return _documents
        End Get
        Set(value As DocumentCollection)
            _documents = value
        End Set
    End Property

    ''' <summary>
    ''' Created with the instance and never reassigned, so bindings to Selections keep seeing the
    ''' same collection.
    ''' </summary>
    Private _selections As New SelectionCollection
    Public ReadOnly Property Selections() As SelectionCollection Implements ISelectionConverter.Selections

        Get
            Return _selections
        End Get

    End Property

#End Region

#Region "Ctors / Init"

    Sub New(documents As DocumentCollection)

        ' Documents goes first because setting SelectionInfos immediately triggers
        ' OnPropertyChanged and UpdateSelections, which dereference _documents for each info.
        Me.Documents = documents
        Me.SelectionInfos = New SelectionInfoCollection

    End Sub

#End Region

#Region "Helpers"

    ''' <summary>
    ''' Moves the CollectionChanged handler from the old collection to the new one, then rebuilds
    ''' Selections, since incremental events from the old collection no longer apply.
    ''' </summary>
    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        If e.Property Is SelectionInfosProperty Then

            If e.NewValue IsNot Nothing Then
                Dim sc As SelectionInfoCollection = e.NewValue
                AddHandler sc.CollectionChanged, AddressOf _selectionInfos_CollectionChanged
            End If

            If e.OldValue IsNot Nothing Then
                Dim sc As SelectionInfoCollection = e.OldValue
                RemoveHandler sc.CollectionChanged, AddressOf _selectionInfos_CollectionChanged
            End If

            UpdateSelections()

        End If

    End Sub

    ''' <summary>
    ''' Diffs current selections against the resolved infos: a selection already present is kept by
    ''' striking it from the currentSelections copy, a newly resolved one is queued, and whatever
    ''' remains in the copy is removed. Example: Selections holds A and B and the infos resolve to B
    ''' and C; B is struck, C queued, then A removed and C added.
    ''' </summary>
    Private Sub UpdateSelections()

        Try
            Dim newSelectionsInfos As SelectionInfoCollection = Me.SelectionInfos

            ' Current selections
            Dim currentSelections As List(Of ISelection) = _selections.ToList
            Dim newSelections As New List(Of ISelection)

            ' A null collection empties Selections; clearing the copy keeps the removal loop below
            ' from acting on already cleared items.
            If newSelectionsInfos Is Nothing Then

                ClearSelections()
                currentSelections.Clear()

            Else

                ' Check which selections to add
                For Each selection In newSelectionsInfos

                    Dim c As ISelection = Me._documents.GetSelectionBySelectionInfo(selection)

                    If c Is Nothing Then
                        ' Infos that do not resolve to a selection are skipped.
                    ElseIf _selections.Contains(c) Then
                        currentSelections.Remove(c)
                    Else
                        newSelections.Add(c)
                    End If

                Next

            End If

            ' Removals run before additions and go by Info, the key RemoveSelection uses.
            For Each selectionToRemove As Interfaces.ISelection In currentSelections
                RemoveSelection(selectionToRemove.Info)
            Next

            For Each selectionToAdd As Interfaces.ISelection In newSelections
                AddSelection(selectionToAdd)
            Next

        Catch ex As Exception
            ' Errors, including a null Documents, go to the central handler and are rethrown only
            ' when it returns True.
            If ExceptionHandling.HandleException(ex) Then Throw
        End Try

    End Sub

    Private Sub AddSelection(selection As ISelection)

        ' Off the owning thread, Dispatcher.Invoke blocks the caller and re-enters this method on
        ' the dispatcher thread, where CheckAccess is True.
        If Me.CheckAccess Then
            If Me._selections IsNot Nothing Then
                Me._selections.Add(selection)
            End If
        Else
            Me.Dispatcher.Invoke(Threading.DispatcherPriority.Normal, New Action(Of ISelection)(AddressOf AddSelection), selection)
        End If

    End Sub

    Private Sub RemoveSelection(selection As ISelectionInfo)

        ' Same marshalling as AddSelection; removal is keyed by the ISelectionInfo, not the
        ' ISelection.
        If Me.CheckAccess Then

            If Me._selections IsNot Nothing Then
                Me._selections.Remove(selection)
            End If
        Else
            Me.Dispatcher.Invoke(Threading.DispatcherPriority.Normal, New Action(Of ISelectionInfo)(AddressOf RemoveSelection), selection)
        End If

    End Sub

    Private Sub ClearSelections()

        If Me.CheckAccess Then
            If Me._selections IsNot Nothing Then
                Me._selections.Clear()
            End If
        Else
            Me.Dispatcher.Invoke(Threading.DispatcherPriority.Normal, New Action(AddressOf ClearSelections))
        End If

    End Sub

    ''' <summary>
    ''' Applies incremental changes: Add resolves and appends infos not yet represented, skipping
    ''' unresolved ones; Remove drops present ones by info; Reset empties Selections. Replace and
    ''' Move match no case and are ignored.
    ''' </summary>
    Private Sub _selectionInfos_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)

        ' Documents is Nothing after Dispose, so late events are ignored.
        If _documents Is Nothing Then
            Return
        End If

        Select Case e.Action
            Case Specialized.NotifyCollectionChangedAction.Add

                For Each info As ISelectionInfo In e.NewItems

                    If Not _selections.Contains(info) Then
                        Dim s As ISelection = Me._documents.GetSelectionBySelectionInfo(info)
                        If s IsNot Nothing Then
                            AddSelection(s)
                        End If
                    End If
                Next

            Case Specialized.NotifyCollectionChangedAction.Remove

                For Each info As ISelectionInfo In e.OldItems
                    If _selections.Contains(info) Then
                        RemoveSelection(info)
                    End If
                Next

            ' Iterates a ToArray snapshot because RemoveSelection changes the collection being
            ' enumerated.
            Case Specialized.NotifyCollectionChangedAction.Reset

                ' Remove all selections
                For Each selection In Selections.ToArray
                    RemoveSelection(selection.Info)
                Next

        End Select

    End Sub

#End Region

#Region "IDisposable"

    Private disposedValue As Boolean = False        ' To detect redundant calls

    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Releases references only; disposedValue is set on every call, so repeated calls skip the
        ' cleanup.
        If Not Me.disposedValue Then
            If disposing Then
                Me._documents = Nothing
                Dim sc As SelectionInfoCollection = Me.SelectionInfos
                If sc IsNot Nothing Then
                    RemoveHandler sc.CollectionChanged, AddressOf _selectionInfos_CollectionChanged
                End If
            End If

        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

#Region "Debug"

    ''' <summary>
    ''' Raised for changes in the assigned Documents collection; both branches are empty, so
    ''' document changes do not touch Selections.
    ''' </summary>
    Private Sub _documents_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles _documents.CollectionChanged

        If e.NewItems IsNot Nothing Then

        End If

        If e.OldItems IsNot Nothing Then

        End If

    End Sub
#End Region

End Class
