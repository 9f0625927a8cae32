' Ends the workflow through the ObveVik implementation taken from the activity context, passing
' the cancel flag and message, but only when the activity is enabled; both paths then signal
' completion.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

    ''' <summary>
    ''' Ends the running workflow through ObveVik, optionally marking it as cancelled and
    ''' passing Message.
    ''' </summary>
    <ActivityGroup("Interact with ObveVik")>
    Public Class TerminateWorkflow
        Inherits ObveVikActivityBase

        <Category("Input"), Description("If set to True, marks this workflow as cancelled.")>
        Property MarkAsCancelled As Boolean
        <Category("Input"), Description("Notification message shown to user.")>
        Property Message As String

        Protected Overrides Sub Execute(context As NativeActivityContext)
            MyBase.Execute(context)
            ' When disabled, completion is signalled without touching ObveVik, so the activity
            ' does nothing else.
            If Not IsEnabled.Get(context) Then
                MyBase.OnCompleted(context)
                Return
            End If

            Dim obveVik As ObveVikImplementation = GetObveVik(context)
            ' A missing implementation is skipped silently, and the activity still completes
            ' normally.
            If obveVik IsNot Nothing Then
                obveVik.TerminateWorkflow(MarkAsCancelled, Message)
            End If

            MyBase.OnCompleted(context)
        End Sub
    End Class

End Namespace
