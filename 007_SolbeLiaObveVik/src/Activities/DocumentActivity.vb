' Switches graphics refresh of a referenced document off and on from a workflow.
' DisableGraphicsUpdate turns refresh off and runs its DoWhileDisabled body. The OnCompleted
' overload used as that body's completion callback then turns refresh back on.
' EnableGraphicsUpdate turns refresh on in a single step. A Document value that is not set leaves
' the document untouched, but the activity still completes.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

    <ActivityGroup("Interact with Documents")>
    Public Class DisableGraphicsUpdate
        Inherits DocumentActivity

        <Browsable(False)>
        Public Property DoWhileDisabled As DoWhileGraphicsDisabledDelegate

        Protected Overrides Sub Execute(context As NativeActivityContext)
            MyBase.Execute(context)

            ' The Document argument must hold a DocumentReference; Nothing skips the call.
            Dim _document As DocumentReference = DirectCast(Me.Document.Get(context), DocumentReference)
            If _document IsNot Nothing Then
                _document.Document.DisableGraphicsUpdate()
            End If

            If DoWhileDisabled Is Nothing OrElse DoWhileDisabled.Handler Is Nothing Then
                MyBase.OnCompleted(context)
            Else
                Dim delegateArguments As IDictionary(Of String, Object) = New Dictionary(Of String, Object)

                ' The body takes no arguments, so the dictionary stays empty; its completion is
                ' routed to the overload below, which restores updates.
                context.ScheduleDelegate(DoWhileDisabled,
                                         delegateArguments,
                                         AddressOf OnCompleted)
            End If
        End Sub

        Protected Overrides Sub OnCompleted(context As NativeActivityContext,
                                            activity As ActivityInstance,
                                            result As IDictionary(Of String, Object))
            MyBase.OnCompleted(context, activity, result)

            Dim _document As DocumentReference = DirectCast(Me.Document.Get(context), DocumentReference)
            If _document IsNot Nothing Then
                _document.Document.EnableGraphicsUpdate()
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Delegate type with no arguments, used for the body that runs while updates are off.
    ''' </summary>
    Public Class DoWhileGraphicsDisabledDelegate
        Inherits ActivityDelegate

    End Class

    <ActivityGroup("Interact with Documents")>
    Public Class EnableGraphicsUpdate
        Inherits DocumentActivity

        Protected Overrides Sub Execute(context As NativeActivityContext)
            MyBase.Execute(context)

            Dim _document As DocumentReference = DirectCast(Me.Document.Get(context), DocumentReference)
            If _document IsNot Nothing Then
                _document.Document.EnableGraphicsUpdate()
            End If

            MyBase.OnCompleted(context)
        End Sub
    End Class

End Namespace
