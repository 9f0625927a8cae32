' Feed that carries the task it reports on and that task's state, so the task list worker can
' announce when a task starts and completes. Its XML adds a State element and the task's own
' element after the base Message and Source elements.
Imports System.Diagnostics

''' <summary>
''' A feed that represents information about running tasks.
''' </summary>
Public Class TaskListWorkerFeed
    Inherits FeedBase

    ' fields
    Private ReadOnly _task As Interfaces.Application.ITask

    Private ReadOnly _state As TaskState

    ' constructors
    Public Sub New(message As String,
                   source As Object,
                   task As Interfaces.Application.ITask,
                   state As TaskState)

        MyBase.New(message, source)

        Me._task = task
        Me._state = state

    End Sub

    Public Sub New(message As String,
                   source As Object,
                   level As TraceLevel,
                   task As Interfaces.Application.ITask,
                   state As TaskState)

        MyBase.New(message, source, level)

        Me._task = task
        Me._state = state

    End Sub

    ' properties
    Public ReadOnly Property Task As Interfaces.Application.ITask
        Get
            Return Me._task
        End Get
    End Property

    Public ReadOnly Property State As TaskState
        Get
            Return Me._state
        End Get
    End Property

    'methods 
    Public Overrides Function ToXml() As Xml.Linq.XElement

        Dim element As Xml.Linq.XElement = MyBase.ToXml()

        element.Add(New Xml.Linq.XElement("State",
                                          Me._state.ToString()))

        ' A feed created with a Nothing task throws NullReferenceException here, so serialization
        ' requires a task.
        element.Add(Me._task.ToXml())

        Return element

    End Function

End Class
