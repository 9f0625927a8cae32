' Turns the outcome of a service-run task into a TaskRunResult with an EPDM task status.
' CreateResult reads the cancellation token, message and cancel flag held by the base class.
' OnActivityCompleted passes each completion to the base class and then keeps its task variables.
Imports System.Runtime.InteropServices
Imports SolbeLia.SolidWorks.EpdmAddin.ObveVikService
Imports SolbeLia.SolidWorks.EpdmAddinUserInterface

Public Class TaskRunCallback
    Inherits CallbackBase(Of TaskRunResult)

    Private _status As EPDM.Interop.epdm.EdmTaskStatus
    Private Property _variables As Dictionary(Of String, String)

    Sub New(port As Int32)
        MyBase.New(port)
        _status = EPDM.Interop.epdm.EdmTaskStatus.EdmTaskStatus_Pending
    End Sub

    Sub New(operation As RunActionOperation, port As Int32)
        MyBase.New(operation, port)
    End Sub

    Public Overrides Function CreateResult() As TaskRunResult
        ' CanceledByUser reflects the token only at the moment the result is built, so a
        ' cancellation requested afterwards is not captured.
        Dim result As New TaskRunResult With {.CanceledByUser = Me.Token.IsCancellationRequested, .Message = Me.Message, .Cancel = Me.Cancel}

        ' A service-side cancel (abort, exception, or completion marked as cancelled) or a user
        ' cancel maps to Abort. Anything else stays Pending.
        If (result.Cancel = True) Or (result.CanceledByUser = True) Then
            result.Status = EPDM.Interop.epdm.EdmTaskStatus.EdmTaskStatus_Abort
        Else
            result.Status = EPDM.Interop.epdm.EdmTaskStatus.EdmTaskStatus_Pending
        End If
        Return result
    End Function

    Public Overrides Sub OnActivityCompleted(id As Guid, isMarkedAsCancelled As Boolean, message As String, taskVariables As Dictionary(Of String, String))
        ' The base class handles the completion first; then this completion's task variables
        ' replace any kept from an earlier call.
        MyBase.OnActivityCompleted(id, isMarkedAsCancelled, message, taskVariables)
        _variables = taskVariables
    End Sub
End Class
