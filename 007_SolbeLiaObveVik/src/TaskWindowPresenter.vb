' Mirrors the application's task queue for a view and lets the view pause the application and step
' through tasks. The constructor subscribes to the enqueue and execute events, then copies the
' current tasks. After that, the list grows on each enqueue and shrinks on each execution.
' Single-stepping is enabled only while the application is paused.
Imports System.Collections.ObjectModel

Imports SolbeLia.Library
Imports SolbeLia.Library.Application

Namespace SolbeLia.ObveVik
Public Class TaskWindowPresenter : Inherits PresenterBase

  Friend Sub New(application As Application)
    MyBase.New(application)

    _app = application

    ' The command calls the application's RunSingleTask directly; UpdateState decides when it may
    ' execute.
    _stepCommand = New SimpleCommand(application, AddressOf _app.RunSingleTask)

    AddHandler _app.TaskEnqueued, AddressOf OnTaskEnqueued
    AddHandler _app.TaskExecuted, AddressOf OnTaskExecuted

    Update()
    UpdateState()
  End Sub

  ''' <summary>
  ''' Tasks are appended without clearing the list, so a second call would list each task twice.
  ''' </summary>
  Private Sub Update()
    For Each task In _app.EnumerateTasks()
      _tasks.Add(task)
    Next
  End Sub

  Private _app As Application

  Public ReadOnly Property Tasks As ObservableCollection(Of ApplicationBase.Task)
    Get
      Return _tasks
    End Get
  End Property

  Private _tasks As ObservableCollection(Of ApplicationBase.Task) = New ObservableCollection(Of ApplicationBase.Task)

  Public Property IsPaused As Boolean
    Get
      Return _app.IsPaused
    End Get
    Set(value As Boolean)
      ' The new value is written to the application only when it changes, and the step command is
      ' refreshed before observers are notified.
      If _app.IsPaused <> value Then
        _app.IsPaused = value
        UpdateState()
        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("IsPaused"))
      End If
    End Set
  End Property

  Private Sub UpdateState()
    If _app.IsPaused Then
      _stepCommand.CanExecute = True
    Else
      _stepCommand.CanExecute = False
    End If
  End Sub

  Public ReadOnly Property RunSingleTask As SimpleCommand
    Get
      Return _stepCommand
    End Get
  End Property

  Private _stepCommand As SimpleCommand

  Private Sub OnTaskEnqueued(sender As Object, e As Library.Application.ApplicationBase.TaskEventArgs)
    _tasks.Add(e.Task)
  End Sub

  Private Sub OnTaskExecuted(sender As Object, e As Library.Application.ApplicationBase.TaskEventArgs)
    If _tasks.Contains(e.Task) Then
      _tasks.Remove(e.Task)
    End If
  End Sub

End Class
End Namespace
