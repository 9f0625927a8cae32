' Runs its body only when its own evaluated text equals the text held by the enclosing string
' builder. Execute pushes a fresh wrapper and runs EvaluateValueActivities with that wrapper on
' top of the string builder stack. OnValueEvaluated then pops it and peeks the builder now on top,
' such as the one SelectCase keeps pushed. On a match it schedules Activities; otherwise it
' completes at once.
Imports SolbeLia.ObveVik.Api
Imports System.Activities.Statements
Imports System.Activities
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace SolbeLia.ObveVik
<Designer("SolbeLia.ObveVik.Activities.CaseDesigner, SolbeLia.ObveVik.Activities")>
Public Class [Case]
    Inherits ActivityBase

    ''' <summary>
    ''' Holds this Case's own evaluated text between Execute and the callbacks.
    ''' </summary>
    Private _value As Variable(Of StringBuilderWrapper) = New Variable(Of StringBuilderWrapper)

    Private _evaluateValue As Sequence = New Sequence()

    Public ReadOnly Property EvaluateValueActivities As Collection(Of Activity)
        Get
            Return _evaluateValue.Activities
        End Get
    End Property

    Private _innerSequence As Sequence = New Sequence()

    Public ReadOnly Property Activities As Collection(Of Activity)
        Get
            Return _innerSequence.Activities
        End Get
    End Property

    Protected Overrides Sub CacheMetadata(ByVal metadata As System.Activities.NativeActivityMetadata)
        MyBase.CacheMetadata(metadata)
        metadata.AddImplementationVariable(_value)
        metadata.AddImplementationChild(_evaluateValue)
        metadata.AddImplementationChild(_innerSequence)
    End Sub

    Protected Overrides Sub Execute(ByVal context As System.Activities.NativeActivityContext)
        MyBase.Execute(context)
        Dim localResources = New ResourceStacks(context)
        Dim value = New StringBuilderWrapper()
        _value.Set(context, value)

        With localResources.StringBuilder
            .Push(value, Me)
            context.ScheduleActivity(_evaluateValue, AddressOf Me.OnValueEvaluated)
        End With
    End Sub

    Protected Sub OnValueEvaluated(ByVal context As System.Activities.NativeActivityContext, ByVal activity As System.Activities.ActivityInstance)

        Dim localResources = New ResourceStacks(context)
        Dim input As IStringBuilder
        With localResources.StringBuilder
            ' Popping first exposes the enclosing builder, so the Peek below reads the text being
            ' switched on rather than this Case's own text.
            .Pop(Me)
            Dim value = _value.Get(context)
            input = .Peek()
            If Not input Is Nothing Then
                ' The match is an ordinal, case-sensitive String.Equals of both texts; for
                ' example, "A" against "a" does not run the body.
                If input.ToString.Equals(value.ToString) Then
                    context.ScheduleActivity(_innerSequence, AddressOf Me.OnCompleted)
                Else
                    OnCompleted(context, activity)
                End If
            End If
            value.Dispose()
        End With

    End Sub

    Protected Overrides Sub OnCompleted(ByVal context As System.Activities.NativeActivityContext, ByVal activity As System.Activities.ActivityInstance)
        _value.Get(context).Dispose()
        MyBase.OnCompleted(context, activity)
    End Sub

End Class
End Namespace
