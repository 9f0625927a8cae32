' Presents one table view as a reorderable tab inside an ObservableCollection shared by the parent
' editor's tabs. Each tab listens to that collection and recomputes whether it can move left or
' right whenever it changes. The move commands shift the tab one position, and both moves and
' selection changes report user changes to the parent editor.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

Public Class TableViewTabPresenter
    Inherits PresenterBase

    ''' <summary>
    ''' WithEvents lets the Handles clause attach the CollectionChanged handler whenever this field
    ''' is assigned.
    ''' </summary>
    Private WithEvents _parentCollection As ObservableCollection(Of TableViewTabPresenter)
    Private _tableSection As ItemTableSection
    Private _parent As EditorPresenter
    Private _isSelected As Boolean

    Friend Sub New(parent As EditorPresenter, parentCollection As ObservableCollection(Of TableViewTabPresenter), tableSection As ItemTableSection, isSelected As Boolean)
        MyBase.New(parent.ServiceContainer)
        _parent = parent
        _tableSection = tableSection
        _parentCollection = parentCollection
        _isSelected = isSelected
        ' Their CanExecute state is set only in the CollectionChanged handler, so it reflects
        ' position only after the collection has changed.
        _moveLeftCommand = New Global.SolbeLia.Library.SimpleCommand(ServiceContainer, Nothing)
        _moveRightCommand = New Global.SolbeLia.Library.SimpleCommand(ServiceContainer, Nothing)
    End Sub

    Public ReadOnly Property Id As String
        Get
            Return _tableSection.Id
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return _tableSection.Name
        End Get
    End Property

    Public ReadOnly Property TableView As ItemTableSection
        Get
            Return _tableSection
        End Get
    End Property

    Public Property IsSelected As Boolean
        Get
            Return _isSelected
        End Get
        Set(value As Boolean)
            ' Only an actual change is reported, so setting the same value does not mark the
            ' editor as changed.
            If _isSelected <> value Then
                _isSelected = value
                _parent.UserMadeChanges()
            End If
        End Set
    End Property

    Private WithEvents _moveLeftCommand As Global.SolbeLia.Library.SimpleCommand

    Public ReadOnly Property MoveLeftCommand As Global.SolbeLia.Library.SimpleCommand
        Get
            Return _moveLeftCommand
        End Get
    End Property

    Private WithEvents _moveRightCommand As Global.SolbeLia.Library.SimpleCommand

    Public ReadOnly Property MoveRightCommand As Global.SolbeLia.Library.SimpleCommand
        Get
            Return _moveRightCommand
        End Get
    End Property

    Private Sub _parent_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles _parentCollection.CollectionChanged
        ' With tabs [A, B, C], A can move only right, C only left and B both ways; the Count check
        ' stops First and Last from throwing on an empty collection.
        _moveLeftCommand.CanExecute = _parentCollection.Count > 0 AndAlso Me IsNot _parentCollection.First
        _moveRightCommand.CanExecute = _parentCollection.Count > 0 AndAlso Me IsNot _parentCollection.Last
    End Sub

    Private Sub _moveRightCommand_Executed(sender As Object, e As EventArgs) Handles _moveRightCommand.Executed
        Dim index = _parentCollection.IndexOf(Me)
        ' Move raises CollectionChanged, so every tab re-evaluates its commands; CanExecute being
        ' false for the last tab keeps index + 1 in range.
        _parentCollection.Move(index, index + 1)
        _parent.UserMadeChanges()
    End Sub

    Private Sub _moveLeftCommand_Executed(sender As Object, e As EventArgs) Handles _moveLeftCommand.Executed
        Dim index = _parentCollection.IndexOf(Me)
        _parentCollection.Move(index, index - 1)
        _parent.UserMadeChanges()
    End Sub

End Class
