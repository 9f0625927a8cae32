' Presents one task-list worker with its name, one TaskPresenter per task, and a command that
' starts the whole worker. The task presenters are built from the worker's Tasks at construction
' only, so tasks added later are not shown. Each TaskPresenter can still run its own task on its
' own.
Imports SolbeLia.Library
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Extensions
Imports SolbeLia.Interfaces.Environment

Public Class TaskWorkerPresenter
    Inherits PresenterBase
    Implements ITaskWorkerPresenter

#Region " Constructor "

    Friend Sub New(worker As ITaskListWorker)
        _worker = worker
        ' The start command holds the same worker, so it runs the whole list rather than a single
        ' task.
        _executeCommand = New StartTaskListWorkerCommand(worker)

        For Each workerTask In _worker.Tasks
            _tasks.Add(New TaskPresenter(workerTask))
        Next
    End Sub

#End Region

#Region " Properties "

    Private _worker As ITaskListWorker
    Private _tasks As New List(Of ITaskPresenter)
    Private _executeCommand As StartTaskListWorkerCommand

    Public ReadOnly Property Name() As String Implements ITaskWorkerPresenter.Name
        Get
            Return _worker.Name
        End Get
    End Property

    Public ReadOnly Property Tasks() As IEnumerable(Of ITaskPresenter) Implements ITaskWorkerPresenter.Tasks
        Get
            Return _tasks
        End Get
    End Property

    Public ReadOnly Property ExecuteCommand() As ICommandPresenter Implements ITaskWorkerPresenter.ExecuteCommand
        Get
            Return _executeCommand
        End Get
    End Property

#End Region

End Class

Public Class StartTaskListWorkerCommand
    Inherits CommandPresenterBase

#Region " Constructor "

    Friend Sub New(taskList As ITaskListWorker)
        _taskList = taskList
        Me.CanExecute = True
    End Sub

#End Region

#Region " Properties "

    Private _taskList As ITaskListWorker

    Public ReadOnly Property TaskList As ITaskListWorker
        Get
            Return _taskList
        End Get
    End Property

#End Region

#Region " Function - Execute "

    Protected Overrides Sub DoExecute(ByVal parameter As Object)
        MyBase.DoExecute(parameter)

        ' Starting is skipped while the worker reports IsWorking, so using the command again
        ' during a run does nothing. CanExecute is set once in the constructor, so the command
        ' stays enabled throughout.
        If Not _taskList.IsWorking Then
            _taskList.Start(True)
        End If
    End Sub

#End Region

End Class
