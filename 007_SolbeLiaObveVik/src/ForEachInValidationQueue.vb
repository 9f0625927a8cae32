' Runs its inner sequence once for each document reference taken from the validation queue. Each
' time, a new BOM row for that document sits on top of the row stack. Execute pushes an empty row
' and calls InternalExecute, which is also the sequence's completion callback. Each pass pops the
' row pushed last, then dequeues the next reference. The activity completes when the queue is
' empty, a dequeue fails, or cancellation is requested.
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

  ''' <summary>
  ''' Uses the ForEachSelection toolbox image and designer.
  ''' </summary>
  <ToolboxBitmap(GetType(ForEachSelection), "Refresh_32x32.png")>
  <Designer("SolbeLia.ObveVik.Activities.ForEachSelectionDesigner, SolbeLia.ObveVik.Activities")>
  Public Class ForEachInValidationQueue
    Inherits ActivityBase

    ''' <summary>
    ''' Activities added through the Activities property run in this sequence, which CacheMetadata
    ''' registers as an implementation child.
    ''' </summary>
    Private _innerSequence As New Sequence

    Public ReadOnly Property Activities As Collection(Of System.Activities.Activity)
      Get
        Return _innerSequence.Activities
      End Get
    End Property

    Protected Overrides Sub CacheMetadata(metadata As System.Activities.NativeActivityMetadata)
      MyBase.CacheMetadata(metadata)

      metadata.AddImplementationChild(_innerSequence)

    End Sub

    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)

      MyBase.Execute(context)
      ' Placeholder push, so every pass of InternalExecute has a row owned by this activity to pop.
      Dim stacks As New ResourceStacks(context)
      stacks.BomRow.Push(Nothing, Me)
      InternalExecute(context, Nothing)

    End Sub

    Private Sub InternalExecute(context As System.Activities.NativeActivityContext, instance As System.Activities.ActivityInstance)

      Dim stacks As New ResourceStacks(context)
      ' Removes the previous document's row, or the placeholder on the first pass.
      stacks.BomRow.Pop(Me)
      Dim obveVik = stacks.ObveVik.Peek

      If obveVik.CancellationToken.IsCancellationRequested Then
        MyBase.OnCompleted(context, instance)
        Exit Sub
      End If

      Dim queue = obveVik.DocumentManagerMode.ValidationQueue
      ' Count only guards the attempt; TryDequeue decides, so a failed dequeue also ends the loop.
      If queue.Count > 0 Then

        Dim documentReference As Api.DocumentReference = Nothing
        If queue.TryDequeue(documentReference) Then

          ' The body works on the dequeued document as the current row.
          stacks.BomRow.Push(New Api.BomRow(obveVik.DocumentManagerMode, documentReference), Me)
          context.ScheduleActivity(_innerSequence, AddressOf Me.InternalExecute)

        Else

          MyBase.OnCompleted(context, instance)

        End If

      Else

        MyBase.OnCompleted(context, instance)

      End If

    End Sub


  End Class

End Namespace
