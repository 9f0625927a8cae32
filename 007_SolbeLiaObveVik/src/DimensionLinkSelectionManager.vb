' Connects a CAD selection manager to a DimensionLinkPresenter. While a connection is open, each
' feed from the manager is handled on the dispatcher, and when the first selection is a dimension
' it becomes a DimensionWrapper set as the Child of the parent's selected dimension. Assigning
' SelectionManager first closes any open connection and disposes the previous manager, so
' OpenConnection has to be called again after each assignment. OpenConnection and CloseConnection
' may both be called repeatedly; extra calls return early.
Imports SolbeLia.Library
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Interfaces.Application
Imports System.ComponentModel
Imports System.Reactive.Linq
Imports System.Reactive.Concurrency


Namespace SolbeLia.ObveVik
    Public Class DimensionLinkSelectionManager
        Inherits ObservablePresenterBase(Of IFeed)

        Private _parent As DimensionLinkPresenter
        Private _selectionType As SelectionType
        Private _pendingChangesCount As Integer = 0

        Public Sub New(parent As DimensionLinkPresenter)
            _parent = parent
            _selectionType = SelectionType.Dimension
        End Sub
        Public ReadOnly Property Parent As DimensionLinkPresenter
            Get
                Return _parent
            End Get
        End Property
        Public Property SelectionType As SelectionType
            Get
                Return _selectionType
            End Get
            Private Set(value As SelectionType)
                ' Skips the change notification when the value is unchanged.
                If value = _selectionType Then Return

                _selectionType = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SelectionType)))
            End Set
        End Property
        Public Property PendingChangesCount As Integer
            Get
                Return _pendingChangesCount
            End Get
            Set(value As Integer)
                ' No equality check here: every assignment raises PropertyChanged, even with the
                ' same count.
                _pendingChangesCount = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(PendingChangesCount)))
            End Set
        End Property

        Private _selectionManagerSubscription As IDisposable
        Private _selectionManager As ISelectionManager
        Public Property SelectionManager As ISelectionManager
            Get
                Return _selectionManager
            End Get
            Set(value As ISelectionManager)
                ' Closing first disables and unsubscribes while the old manager is still alive,
                ' before it is disposed.
                CloseConnection()

                ' Assigning a manager hands its lifetime to this class: the previous one is
                ' disposed on replacement, including when the new value is Nothing.
                _selectionManager?.Dispose()

                _selectionManager = value
            End Set
        End Property

        Friend Sub OpenConnection()
            If _selectionManager Is Nothing Then Return
            If _selectionManagerSubscription IsNot Nothing Then Return

            ' DispatcherScheduler.Current takes the dispatcher of the thread calling
            ' OpenConnection, so HandleSelectionManagerFeed runs on that thread.
            _selectionManagerSubscription = _selectionManager _
                .ObserveOn(DispatcherScheduler.Current) _
                .Subscribe(AddressOf HandleSelectionManagerFeed)
            ' Enabled after the subscription exists, mirroring CloseConnection, which disables
            ' before unsubscribing.
            _selectionManager.IsEnabled = True
        End Sub
        Friend Sub CloseConnection()
            If _selectionManager Is Nothing Then Return
            If _selectionManagerSubscription Is Nothing Then Return

            _selectionManager.IsEnabled = False
            _selectionManagerSubscription.Dispose()
            _selectionManagerSubscription = Nothing

        End Sub
        ''' <summary>
        ''' The feed value itself is ignored; the handler reads the manager's current Selections and
        ''' acts only on the first one.
        ''' </summary>
        Private Sub HandleSelectionManagerFeed(feed As IFeed)
            If _selectionManager.Selections.Count = 0 Then Return

            Dim selection = _selectionManager.Selections.First()

            If selection.Type = SelectionType.Dimension Then
                If _parent.SelectedDimension IsNot Nothing Then
                    Dim presenter = _parent.SelectedDimension

                    ' Path and Value both take the selection name, so a selection named D1 shows
                    ' as "D1 = D1".
                    Dim wrapper = New DimensionWrapper With {
                        .Path = selection.Name,
                        .Value = selection.Name
                    }
                    presenter.Child = wrapper
                End If
            End If

        End Sub

    End Class
End Namespace
