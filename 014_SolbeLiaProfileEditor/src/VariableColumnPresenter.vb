' Presents one variable as a checkable entry in a shared ordered list, with move commands that
' reorder that list. Each entry handles the list's changes to enable its own moves. It calls the
' owner's callback on each check change and each move.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

Public Class VariableColumnPresenter
  Inherits PresenterBase

  Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, parent As ObservableCollection(Of VariableColumnPresenter), variable As VariableSection, isChecked As Boolean,
                 userMadeChanges As [Action])
    MyBase.New(serviceContainer)
    _parent = parent
    _variable = variable
    _isChecked = isChecked
    _userMadeChanges = userMadeChanges
    ' The commands are enabled only from the list's change handler, so their state reflects
    ' position once the list has changed after this entry joined.
    _moveUp = New Global.SolbeLia.Library.SimpleCommand(serviceContainer, Nothing)
    _moveDown = New Global.SolbeLia.Library.SimpleCommand(serviceContainer, Nothing)
  End Sub

  Private WithEvents _parent As ObservableCollection(Of VariableColumnPresenter)

  Private Sub _parent_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles _parent.CollectionChanged
    ' Example: in a list of three, the first entry can only move down, the middle one can move
    ' both ways, and the last can only move up.
    _moveUp.CanExecute = (_parent.Count > 0 AndAlso Me IsNot _parent.First())
    _moveDown.CanExecute = (_parent.Count > 0 AndAlso Me IsNot _parent.Last())
  End Sub

  Private _userMadeChanges As [Action]

  Private _variable As VariableSection
  Public ReadOnly Property Variable As VariableSection
    Get
      Return _variable
    End Get
  End Property
  Public ReadOnly Property Name As String
    Get
      ' Shown as the group's display name, a backslash, then the variable name; the variable's
      ' parent is cast to a variable group, so it must be one.
      Return String.Format("{0}\{1}", CType(_variable.Parent, VariableGroupSection).DisplayName, _variable.Name)
    End Get
  End Property

  Private _isChecked As Boolean
  Public Property IsChecked As Boolean
    Get
      Return _isChecked
    End Get

    Set(value As Boolean)
      ' Setting the same value does nothing, so the callback fires only on a real change.
      If _isChecked = value Then Return

      _isChecked = value
      OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(IsChecked)))
      _userMadeChanges.Invoke()
    End Set
  End Property

  Private WithEvents _moveUp As Global.SolbeLia.Library.SimpleCommand
  Public ReadOnly Property MoveUp As Global.SolbeLia.Library.SimpleCommand
    Get
      Return _moveUp
    End Get
  End Property
  Private WithEvents _moveDown As Global.SolbeLia.Library.SimpleCommand
  Public ReadOnly Property MoveDown As Global.SolbeLia.Library.SimpleCommand
    Get
      Return _moveDown
    End Get
  End Property

  Private Sub _moveDown_Executed(sender As Object, e As EventArgs) Handles _moveDown.Executed
    Dim currentIndex = _parent.IndexOf(Me)
    ' The move raises a collection change, which refreshes the move commands of each entry
    ' listening to this list.
    _parent.Move(currentIndex, currentIndex + 1)
    _userMadeChanges.Invoke()
  End Sub

  Private Sub _moveUp_Executed(sender As Object, e As EventArgs) Handles _moveUp.Executed
    Dim currentIndex = _parent.IndexOf(Me)
    _parent.Move(currentIndex, currentIndex - 1)
    _userMadeChanges.Invoke()
  End Sub

End Class
