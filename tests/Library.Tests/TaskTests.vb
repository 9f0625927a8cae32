Imports SolbeLia.Library
Imports Xunit

Public Class TaskTests

    Private Class RecordingTask
        Inherits SolbeLia.Library.Task

        Public WorkingDuringExecute As Boolean

        Public Overrides Sub Execute()
            WorkingDuringExecute = IsWorking
        End Sub
    End Class

    <Fact>
    Public Sub ATaskIsWorkingWhileATaskListWorkerRunsIt()
        Dim task As New RecordingTask
        Dim worker As New TaskListWorker
        worker.Tasks.Add(task)

        worker.Start(False)

        Assert.True(task.WorkingDuringExecute)
        Assert.False(task.IsWorking)
    End Sub
End Class
