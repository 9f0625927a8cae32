Imports System.Windows
Imports SolbeLia.SolidWorks.EpdmAddin.ObveVikService
Imports SolbeLia.SolidWorks.EpdmAddinUserInterface

Public Class TaskLaunchCallback
    Inherits CallbackBase(Of TaskLaunchResult)

    Private _variables As Dictionary(Of String, String)

    Sub New(port As Int32)
        MyBase.New(port)
        _variables = New Dictionary(Of String, String)
    End Sub

    Sub New(operation As RunActionOperation, port As Int32)
        MyBase.New(operation, port)
        _variables = New Dictionary(Of String, String)
    End Sub

    Public Overrides Function CreateResult() As TaskLaunchResult
        ' CanceledByUser reads the token when the result is built, so a cancellation requested
        ' after completion still counts.
        Return New TaskLaunchResult With {.TaskVariables = _variables, .CanceledByUser = Me.Token.IsCancellationRequested, .Cancel = Me.Cancel, .Message = Me.Message}
    End Function

    Public Overrides Sub OnActivityCompleted(id As Guid, isMarkedAsCancelled As Boolean, message As String, taskVariables As Dictionary(Of String, String))
        ' Kept so CreateResult can hand the service's task variables back to the calling task; set
        ' before the base marks the activity completed, so the waiter never reads the old value.
        _variables = taskVariables
        MyBase.OnActivityCompleted(id, isMarkedAsCancelled, message, taskVariables)
    End Sub
End Class
