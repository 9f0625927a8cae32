' Base selection manager that holds a selection collection, a selection-type filter and an enabled
' flag, and raises change notifications for each of them. It captures the dispatcher of the
' constructing thread. Every event raise goes through CheckAccess and is re-queued with
' BeginInvoke when called from another thread, so handlers run on that thread. The collection is
' held WithEvents, so adds, removes and resets also raise a SelectionCount change.
' ClearSelections, Update and ReApplyAllSelections are empty overridables for subclasses to fill
' in.
Imports System.Windows.Threading

Public Class SelectionManager
    Inherits Library.ObservableBase(Of Interfaces.Application.IFeed)
    Implements Interfaces.Cad.ISelectionManager

    Private _dispatcher As Dispatcher
    Private _isEnabled As Boolean

    Public Sub New(ByVal selectionFilter As Interfaces.Cad.SelectionType)
        ' CurrentDispatcher belongs to the calling thread, so the manager must be constructed on
        ' the thread that should receive its events.
        _dispatcher = Dispatcher.CurrentDispatcher
        _selectionFilter = selectionFilter
    End Sub

    ''' <summary>
    ''' Verifies if the caller is running on the UI thread.
    ''' </summary>
    Protected Function CheckAccess() As Boolean
        ' Compares thread identity with the dispatcher's thread rather than calling
        ' Dispatcher.CheckAccess.
        Return _dispatcher.Thread Is System.Threading.Thread.CurrentThread
    End Function

    ReadOnly Property Dispatcher As Dispatcher
        Get
            Return _dispatcher
        End Get
    End Property

    Property IsEnabled As Boolean Implements Interfaces.Cad.ISelectionManager.IsEnabled
        Get
            Return _isEnabled
        End Get
        Set(ByVal value As Boolean)
            If _isEnabled <> value Then
                ' Changing is raised before the field is written and Changed after it, and only
                ' when the value really differs.
                OnPropertyChanging(New System.ComponentModel.PropertyChangingEventArgs(NameOf(IsEnabled)))
                _isEnabled = value
                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(IsEnabled)))
            End If
        End Set
    End Property

    Overridable Sub ClearSelections() Implements Interfaces.Cad.ISelectionManager.ClearSelections

    End Sub

    Overridable ReadOnly Property SelectionCount As Integer Implements Interfaces.Cad.ISelectionManager.SelectionCount
        Get
            ' The Selections setter accepts Nothing, so the count treats a missing collection as
            ' zero.
            If _selections Is Nothing Then
                Return 0
            Else
                Return _selections.Count
            End If
        End Get
    End Property

    Private _selectionFilter As Interfaces.Cad.SelectionType

    Property SelectionFilter As Interfaces.Cad.SelectionType Implements Interfaces.Cad.ISelectionManager.SelectionFilter
        Get
            Return _selectionFilter
        End Get
        Set(ByVal value As Interfaces.Cad.SelectionType)
            If _selectionFilter <> value Then
                OnPropertyChanging(New System.ComponentModel.PropertyChangingEventArgs(NameOf(SelectionFilter)))
                _selectionFilter = value
                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(SelectionFilter)))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Because the field is WithEvents, assigning a new collection detaches the handler from the
    ''' old one and attaches it to the new one.
    ''' </summary>
    Private WithEvents _selections As Interfaces.Cad.SelectionInfoCollection = New Interfaces.Cad.SelectionInfoCollection

    Property Selections As Interfaces.Cad.SelectionInfoCollection Implements Interfaces.Cad.ISelectionManager.Selections
        Get
            Return _selections
        End Get
        Set(ByVal value As Interfaces.Cad.SelectionInfoCollection)
            ' Does nothing when the same collection is assigned again.
            If _selections IsNot value Then
                ' Both Changing notifications precede the swap; afterwards SelectionsChanged fires
                ' before the two Changed notifications.
                OnPropertyChanging(New System.ComponentModel.PropertyChangingEventArgs(NameOf(Selections)))
                OnPropertyChanging(New System.ComponentModel.PropertyChangingEventArgs(NameOf(SelectionCount)))
                _selections = value
                OnSelectionsChanged(EventArgs.Empty)
                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(Selections)))
                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(SelectionCount)))
            End If
        End Set
    End Property

    Public Event SelectionsChanged As EventHandler Implements Interfaces.Cad.ISelectionManager.SelectionsChanged

    Protected Overridable Sub OnSelectionsChanged(e As EventArgs)
        ' Off the dispatcher thread, this queues the same method asynchronously; it then passes
        ' CheckAccess there, so the event may fire after the caller has returned.
        If CheckAccess() = True Then RaiseEvent SelectionsChanged(Me, e) Else Dispatcher.BeginInvoke(New Action(Of EventArgs)(AddressOf OnSelectionsChanged), e)
    End Sub

    Public Event PropertyChanged As Global.System.ComponentModel.PropertyChangedEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub OnPropertyChanged(e As System.ComponentModel.PropertyChangedEventArgs)
        If CheckAccess() = True Then RaiseEvent PropertyChanged(Me, e) Else Dispatcher.BeginInvoke(New Action(Of System.ComponentModel.PropertyChangedEventArgs)(AddressOf OnPropertyChanged), e)
    End Sub

    Public Event PropertyChanging As Global.System.ComponentModel.PropertyChangingEventHandler Implements Global.System.ComponentModel.INotifyPropertyChanging.PropertyChanging

    Protected Overridable Sub OnPropertyChanging(e As System.ComponentModel.PropertyChangingEventArgs)
        If CheckAccess() = True Then RaiseEvent PropertyChanging(Me, e) Else Dispatcher.BeginInvoke(New Action(Of System.ComponentModel.PropertyChangingEventArgs)(AddressOf OnPropertyChanging), e)
    End Sub

    Private Sub _selections_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs) Handles _selections.CollectionChanged
        Select Case e.Action
            ' Move and Replace leave the count unchanged, so they raise no SelectionCount
            ' notification.
            Case Specialized.NotifyCollectionChangedAction.Add, Specialized.NotifyCollectionChangedAction.Remove, Specialized.NotifyCollectionChangedAction.Reset
                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(SelectionCount)))
        End Select
    End Sub

    ''' <summary>
    ''' Updates the selection manager by verifying that
    ''' all selections are still valid, usually invoked
    ''' after model changes.
    ''' 
    ''' This version does nothing.
    ''' </summary>
    Overridable Sub Update() Implements Interfaces.Cad.ISelectionManager.Update

    End Sub

    ''' <summary>
    ''' Called after document reload to reapply all selections
    ''' in the list to their referenced features.
    ''' This version does nothing.
    ''' </summary>
    Overridable Sub ReApplyAllSelections() Implements Interfaces.Cad.ISelectionManager.ReApplyAllSelections

    End Sub

End Class
