' Runs its inner sequence once for each item in the ObveVik object's Selections, with that item on
' top of the variable source stack while the sequence runs. Execute stores the selection
' enumerator in a workflow variable, pushes an empty source and calls InternalExecute, which is
' also the completion callback. InternalExecute pops the previous pass's entry, then either pushes
' the next item and schedules the sequence, or completes once the items run out. Faults in the
' sequence go to FaultHandler.
Imports System.Activities
Imports System.Activities.Statements
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Linq
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Api
Imports System.Drawing
Imports SolbeLia.ObveVik.Activities

Namespace SolbeLia.ObveVik

  <ToolboxBitmap(GetType(ForEachSelection), "Refresh_32x32.png")>
  <Designer("SolbeLia.ObveVik.Activities.ForEachSelectionDesigner, SolbeLia.ObveVik.Activities")>
  Public Class ForEachSelection
    Inherits ActivityBase

    Private _innerSequence As New Sequence
    Private _enumerator As New Variable(Of IEnumerator(Of Item))

    Protected Overrides Sub CacheMetadata(metadata As System.Activities.NativeActivityMetadata)
      MyBase.CacheMetadata(metadata)

      metadata.AddImplementationVariable(_enumerator)
      metadata.AddImplementationChild(_innerSequence)

    End Sub

    Public ReadOnly Property Activities As Collection(Of System.Activities.Activity)
      Get
        Return _innerSequence.Activities
      End Get
    End Property

    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)

      Dim stacks As New ResourceStacks(context)

      Dim obveVik As ObveVik.Api.ObveVik = stacks.ObveVik.Peek
      If obveVik IsNot Nothing Then
        ' Returns before MyBase.Execute and before any push, so nothing has to be popped.
        If obveVik.CancellationToken.IsCancellationRequested Then
          'Do nothing
          Exit Sub
        End If
      End If

      MyBase.Execute(context)

      ' Without an ObveVik object nothing is pushed or scheduled.
      If obveVik IsNot Nothing Then
        'Get values and store in the variable enumerator.
        _enumerator.Set(context, obveVik.Selections.GetEnumerator)

        'Push value so we know we are evaluating an SubBomRows.
        stacks.VariableSource.Push(Nothing, Me)

        InternalExecute(context, Nothing)

      End If

    End Sub


    Private Sub InternalExecute(context As System.Activities.NativeActivityContext, activity As System.Activities.ActivityInstance)

      Dim stacks As New ResourceStacks(context)

      'Pop from the stack.
      'There is no way to have a variables source context without popping and
      'scheduling the activity.
      stacks.VariableSource.Pop(Me)

      'Variable assignments
      Dim enumerator = _enumerator.Get(context)
      If enumerator.MoveNext Then

        ' Stays pushed while the sequence runs; it is popped at the start of the next pass.
        stacks.VariableSource.Push(enumerator.Current, Me)
        context.ScheduleActivity(_innerSequence, AddressOf Me.InternalExecute, AddressOf Me.FaultHandler)

      Else

        MyBase.OnCompleted(context, activity)

      End If


    End Sub


  End Class

End Namespace
