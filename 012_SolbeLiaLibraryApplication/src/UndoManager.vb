Imports SolbeLia.Interfaces.Application
Imports System.ComponentModel

Namespace SolbeLia.Library.Application
''' <summary>
''' Keeps the undo and redo stacks. Add runs a unit and records it. While a unit's Do or Undo is
''' running, any further Add from inside it is nested under the running unit instead of being
''' recorded as a separate step.
''' </summary>
Public Class UndoManager
  Inherits PresenterBase

  Private ReadOnly _undoStack As New Stack(Of UndoUnitBase)
  Private ReadOnly _redoStack As New Stack(Of UndoUnitBase)
  ''' <summary>
  ''' The top of this stack is the unit whose Do() is currently running inside Add. Nested Add calls
  ''' attach themselves to it as children.
  ''' </summary>
  Private ReadOnly _addStack As New Stack(Of UndoUnitBase)
  ''' <summary>
  ''' True while Add, Undo or Redo is running a unit. It routes re-entrant Add calls into the nested
  ''' branch below.
  ''' </summary>
  Private _isUndoing As Boolean = False

  Public Sub New(serviceContainer As Interfaces.Application.IServiceContainer)
    MyBase.New(serviceContainer)

  End Sub

  ''' <summary>
  ''' A Stack enumerates from the top, so the most recent action comes first.
  ''' </summary>
  Public ReadOnly Property UndoStack() As IEnumerable(Of UndoUnitBase)
    Get
      Return _undoStack
    End Get
  End Property

  Public ReadOnly Property RedoStack() As IEnumerable(Of UndoUnitBase)
    Get
      Return _redoStack
    End Get
  End Property

  Public ReadOnly Property CanUndo As Boolean
    Get
      Return _undoStack.Count > 0
    End Get
  End Property

  Public ReadOnly Property CanRedo As Boolean
    Get
      Return _redoStack.Count > 0
    End Get
  End Property

  ''' <summary>
  ''' Подія, що відбувається при додаванні нового елемента до списку undo елементів
  ''' </summary>
  Public Event ItemAdded As EventHandler(Of UndoUnitBase)
  ''' <summary>
  ''' Подія, що відбувається при видаленні елемента з списку undo елементів
  ''' </summary>
  Public Event ItemRemoved As EventHandler(Of UndoUnitBase)
  ''' <summary>
  ''' Подія, що відбувається при зміні властивості CanUndo
  ''' </summary>
  Public Event CanUndoChanged As EventHandler
  ''' <summary>
  ''' Подія, що відбувається при зміні властивості CanRedo
  ''' </summary>
  Public Event CanRedoChanged As EventHandler

  ''' <summary>
  ''' Видаляє всі undo та redo елементи зі списків
  ''' </summary>
  Public Sub Reset()
    ' Чистимо redo елементи
    For Each actionCallback In _redoStack
      ' ItemRemoved is raised before Dispose so handlers can still read the unit. Every unit is
      ' disposed, so none may be reused after Reset.
      RaiseEvent ItemRemoved(Me, actionCallback)
      actionCallback.Dispose()
    Next
    ' Чистимо undo елементи
    For Each actionCallback In _undoStack
      RaiseEvent ItemRemoved(Me, actionCallback)
      actionCallback.Dispose()
    Next
    ' Чистимо стеки
    _undoStack.Clear()
    _redoStack.Clear()

    OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CanUndo)))
    OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CanRedo)))
    RaiseEvent CanUndoChanged(Me, EventArgs.Empty)
    RaiseEvent CanRedoChanged(Me, EventArgs.Empty)

  End Sub

  ''' <summary>
  ''' Додає новий об'єкт команди у колекцію елементів undo. 
  ''' </summary>
  ''' <param name="unit">Команда</param>
  ''' <remarks>Undo елементи, які додаються вручну, не додаються в історію команд</remarks>
  Public Sub Add(ByVal unit As UndoUnitBase)
    If _isUndoing Then
      'We are running Do() & Undo() operations inside Do() (most likely recursive as this 'if' is tested
      'before the add stack controls) of the current undoUnit.
      'We still want the Do() operation to be treated as a composite transaction
      'so that a single Undo() will immediately undo all the side effect of the Do().

      'Therefore, we push the new operation on the current child collection.
      'This will cause the current parent Do() to execute the operation
      'rather than the addStack control.

      'This may be recursive, but the current undoUnit will get all Do() and Undo()
      'as needed.

      Debug.Assert(_addStack.Count > 0)
      ' Only Add pushes onto _addStack. Inside Undo or Redo there is no parent, so the unit is run
      ' here but not recorded anywhere.
      If _addStack.Count > 0 Then
        _addStack.Peek().Children.Add(unit)
      End If

      'Note this ignores any redo stack, because the Undo/Redo/Undo/Redo already occurred during the 
      'do of this operation and will work out the same.

      'There may be reason to call Clear() for careful programmers,
      'but it might cause unexpected behavior for non-careful programmers...
      'need to evaluate based on usage.

      unit.Do()
      Exit Sub
    End If

    Try
      _isUndoing = True

      _addStack.Push(unit)
      ' The unit is recorded and placed on _addStack before Do() runs. That way, Add calls made by
      ' its Do() become its children and a single Undo reverses them all.
      _undoStack.Push(unit)
      RaiseEvent ItemAdded(Me, unit)

      'Clear redoStack and fire ItemRemoved event for each redoUnit
      Dim redoUnits As UndoUnitBase() = _redoStack.ToArray()
      _redoStack.Clear()
      For Each ru As UndoUnitBase In redoUnits
        RaiseEvent ItemRemoved(Me, ru)
        ru.Dispose()
      Next

      unit.Do()

      OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CanUndo)))
      OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CanRedo)))
      RaiseEvent CanUndoChanged(Me, EventArgs.Empty)
      RaiseEvent CanRedoChanged(Me, EventArgs.Empty)
    Finally
      ' This runs even if Do() throws, so the flag and _addStack do not leave later Add calls
      ' stuck in the nested branch.
      _isUndoing = False
      'pop the add stack
      _addStack.Pop()
    End Try
    Return
  End Sub

  ''' <summary>
  ''' Відбувається при виконанні undo або redo команд
  ''' </summary>
  Public Event UndoActionPerformed As EventHandler(Of UndoUnitBase)

  ''' <summary>
  ''' Оборотюються усі дії, починаючи з останньої. Всі отримані Undo об'єкти додаються до redo stack
  ''' </summary>
  Public Sub Undo()
    If _undoStack.Count > 0 Then
      Try
        _isUndoing = True
        ' Peek is used rather than Pop. If Undo() throws, the unit stays on the undo stack and the
        ' error is rethrown wrapped, with the original exception as the inner one.
        Dim undoAction As UndoUnitBase = _undoStack.Peek()
        Try
          undoAction.Undo()
        Catch ex As Exception
          Throw New UndoOperationFailedException("", ex)
        End Try
        ' The unit moves to the redo stack only after Undo() succeeded.
        _undoStack.Pop()
        _redoStack.Push(undoAction)
        undoAction.IsUndone = True
        RaiseEvent UndoActionPerformed(Me, undoAction)

        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CanUndo)))
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CanRedo)))
        RaiseEvent CanUndoChanged(Me, EventArgs.Empty)
        RaiseEvent CanRedoChanged(Me, EventArgs.Empty)
      Finally
        _isUndoing = False
      End Try
    End If
  End Sub

  ''' <summary>
  ''' Повертає усі усунені дії. Всі отримані Undo об'єкти додаються до undo stack
  ''' </summary>
  Public Sub Redo()
    If _redoStack.Count > 0 Then
      Try
        _isUndoing = True
        ' This mirrors Undo: the unit stays on the redo stack if Do() throws, and moves to the
        ' undo stack only on success.
        Dim redoAction As UndoUnitBase = _redoStack.Peek()
        Try
          redoAction.Do()
        Catch ex As Exception
          Throw New UndoOperationFailedException("", ex)
        End Try
        _redoStack.Pop()
        _undoStack.Push(redoAction)
        redoAction.IsUndone = False
        RaiseEvent UndoActionPerformed(Me, redoAction)

        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CanUndo)))
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CanRedo)))
        RaiseEvent CanUndoChanged(Me, EventArgs.Empty)
        RaiseEvent CanRedoChanged(Me, EventArgs.Empty)
      Finally
        _isUndoing = False
      End Try
    End If
  End Sub

End Class

End Namespace
