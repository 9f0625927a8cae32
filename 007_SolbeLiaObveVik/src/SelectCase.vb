' Evaluates a value once and keeps it available while a series of Case activities run. Execute
' pushes a fresh wrapper and runs EvaluateValueActivities with it on top of the string builder
' stack. Unlike Case, OnValueEvaluated leaves the wrapper pushed while Activities run, so each
' Case peeks this value after popping its own. Every Case whose text matches runs, since nothing
' stops the sequence after a match.
Imports SolbeLia.ObveVik.Api
Imports System.Activities.Statements
Imports System.Activities
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace SolbeLia.ObveVik
<Designer("SolbeLia.ObveVik.Activities.SelectCaseDesigner, SolbeLia.ObveVik.Activities")>
Public Class SelectCase
    Inherits ActivityBase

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

    ''' <summary>
    ''' There is no pop here, because the wrapper must stay on top for the Cases.
    ''' </summary>
    Protected Sub OnValueEvaluated(ByVal context As System.Activities.NativeActivityContext, ByVal activity As System.Activities.ActivityInstance)
        context.ScheduleActivity(_innerSequence, AddressOf Me.OnCompleted)
    End Sub

    ''' <summary>
    ''' Pops only after the whole inner sequence has finished, keeping the value within reach of
    ''' every Case; it then disposes the value and completes.
    ''' </summary>
    Protected Overrides Sub OnCompleted(ByVal context As System.Activities.NativeActivityContext, ByVal activity As System.Activities.ActivityInstance)
        Dim localResources = New ResourceStacks(context)
        localResources.StringBuilder.Pop(Me)
        _value.Get(context).Dispose()
        MyBase.OnCompleted(context, activity)
    End Sub


End Class
End Namespace
