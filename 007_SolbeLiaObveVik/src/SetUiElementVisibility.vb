' Runs a sequence of child activities that work out a condition, then sets the visibility of the
' profile element presenter on top of the resource stack from that condition. Execute pushes a new
' Condition owned by this activity and schedules the sequence. OnCompleted pops that same
' condition and copies its Value to the presenter's IsVisible.
Imports SolbeLia.Library.Activities.ActivityMapping
Imports SolbeLia.ObveVik.Activities
Imports System.Activities
Imports System.Activities.Statements
Imports System.Collections.ObjectModel
Imports System.ComponentModel.Composition
Imports System.ComponentModel
Imports System.Windows.Markup

Namespace SolbeLia.ObveVik
    <System.ComponentModel.Designer("SolbeLia.ObveVik.Activities.SetUiElementVisibilityDesigner, SolbeLia.ObveVik.Activities")>
    Public Class SetUiElementVisibility
        Inherits ActivityBase

        Private _evaluateCondition As New Sequence

        ''' <summary>
        ''' Children added here become the body of the private sequence, so they run inside it
        ''' rather than as direct children of this activity.
        ''' </summary>
        Public ReadOnly Property Activities As Collection(Of Activity)
            Get
                Return _evaluateCondition.Activities
            End Get
        End Property

        Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
            MyBase.CacheMetadata(metadata)
            ' The sequence must be registered as an implementation child, or the workflow runtime
            ' rejects scheduling it in Execute.
            metadata.AddImplementationChild(_evaluateCondition)
        End Sub
        Protected Overrides Sub Execute(context As NativeActivityContext)
            MyBase.Execute(context)

            Dim condition As New Condition
            Dim resources As New ResourceStacks(context)

            ' Pushed before scheduling so child activities can set its Value. OnCompleted pops it
            ' with the same owner.
            resources.Condition.Push(condition, Me)

            context.ScheduleActivity(_evaluateCondition, AddressOf OnCompleted, AddressOf FaultHandler)

        End Sub
        Protected Overrides Sub OnCompleted(context As NativeActivityContext, activity As ActivityInstance)
            MyBase.OnCompleted(context, activity)

            Dim resources As New ResourceStacks(context)

            Dim condition = resources.Condition.Pop(Me)
            ' Expects a presenter on the stack, such as the element UpdateUserInterface pushes for
            ' each event.
            Dim target = resources.ProfileElementPresenter.Peek
            target.IsVisible = condition.Value
        End Sub

    End Class
End Namespace
