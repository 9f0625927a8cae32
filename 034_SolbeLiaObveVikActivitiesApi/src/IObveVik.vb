' Host services used while activities run. They report cancellation and CAD session state,
' terminate the workflow, show notifications, report progress and expose the current item table.
Imports System.Activities

Public Interface IObveVik
    Inherits IVariableSource

    ReadOnly Property IsCancellationRequested As Boolean
    ReadOnly Property IsCadSessionActive As Boolean
    Sub TerminateWorkflow(markAsAborted As Boolean, Optional message As String = Nothing)
    Sub ShowNotification(message As String)
    ReadOnly Property CurrentItemTable As IItemTable
    Sub ReportProgress(message As String)
    ''' <summary>
    ''' Hooks that receive the System.Activities Activity instance when it starts executing and when
    ''' it completes.
    ''' </summary>
    Sub ActivityExecuting(instance As Activity)
    Sub ActivityCompleted(instance As Activity)
End Interface
