''' <summary>
''' Runs an ordered collection of tasks one after another on a worker. Each task's own feeds are
''' forwarded to the worker's subscribers, and the worker adds its own starting and completed feeds
''' around each task. Cancellation is checked only between tasks, so a task that is already running
''' is not interrupted. WorkerList, in the same file, finds the worker that follows a given one in a
''' list.
''' </summary>
Public Class TaskListWorker
    Inherits Worker(Of Interfaces.Application.IFeed)
    Implements Interfaces.Application.ITaskListWorker

    ' fields
    Private ReadOnly _tasks As Interfaces.Application.TaskCollection

    ' constructors and finalizers
    Public Sub New()

        Me._tasks = New Interfaces.Application.TaskCollection()

    End Sub

    Public Sub New(name As String)
        MyBase.New(name)

        Me._tasks = New Interfaces.Application.TaskCollection()

    End Sub

    ' properties
    Public ReadOnly Property Tasks As Interfaces.Application.TaskCollection Implements Interfaces.Application.ITaskListWorker.Tasks
        Get
            Return Me._tasks
        End Get
    End Property

    ' methods
    <System.ComponentModel.Description("By default runs the tasks in the task list sequentially.")>
    Protected Overrides Sub DoWork()

        ' Looping over a ToList copy lets the task collection change during the run without
        ' breaking the loop, but tasks added mid-run are not executed.
        For Each task As Interfaces.Application.ITask In Me._tasks.ToList()

            If MyBase.IsCanceled Then

                Return

            End If

            MyBase.NotifyOnNext(New TaskListWorkerFeed($"Starting task ""{task}""",
                                                       Me.GetType().Name,
                                                       TraceLevel.Verbose,
                                                       task,
                                                       TaskState.Starting))
            ' For the duration of Execute, the task's next, error and completed notifications are
            ' passed on to this worker's observers. Leaving the Using block ends that subscription
            ' before the next task starts.
            Using task.Subscribe(AddressOf MyBase.NotifyOnNext,
                                 AddressOf MyBase.NotifyOnError,
                                 AddressOf MyBase.NotifyOnCompleted)

                task.Execute()

            End Using

            MyBase.NotifyOnNext(New TaskListWorkerFeed($"Completed task ""{task}""",
                                                       Me.GetType().Name,
                                                       TraceLevel.Verbose,
                                                       task,
                                                       TaskState.Completed))
        Next

    End Sub

    Public Overrides Function ToXml() As Xml.Linq.XElement

        Dim element As Xml.Linq.XElement = MyBase.ToXml()

        ' Each task's element is nested under the worker's element in collection order.
        For Each task As Interfaces.Application.ITask In Me.Tasks

            element.Add(task.ToXml())

        Next

        Return element

    End Function

End Class

Public Class WorkerList
    Inherits List(Of Interfaces.Application.IWorker(Of Interfaces.Application.IFeed))

    ' methods
    Public Function GetNext(previous As Interfaces.Application.IWorker(Of Interfaces.Application.IFeed)) As Interfaces.Application.IWorker(Of Interfaces.Application.IFeed)

        ' Returns Nothing when previous is not in the list or is its last item. For example, in a
        ' three-item list, passing the item at index 1 returns the item at index 2, and passing
        ' index 2 returns Nothing.
        If Not MyBase.Contains(previous) Then

            Return Nothing

        End If

        If MyBase.IndexOf(previous) = Me.Count - 1 Then

            Return Nothing

        End If

        Return MyBase.Item(MyBase.IndexOf(previous) + 1)

    End Function

End Class
