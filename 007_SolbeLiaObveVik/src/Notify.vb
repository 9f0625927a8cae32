' Defines two activities that collect the text written by their inner sequence into a fresh string
' builder and then send it out. Notify passes the text to a notifier, and WriteTrace writes it to
' the trace output. Each Execute creates a StringBuilderWrapper, keeps it in a workflow variable
' and pushes it on the string builder stack so nested activities append to it. It then schedules
' the sequence with OnCompleted as the completion callback. OnCompleted pops the builder, emits
' the text, clears the variable and disposes the wrapper. A cancellation seen at Execute skips the
' whole run.
Imports System.Activities
Imports System.Activities.Statements
Imports System.Activities.Expressions
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Api
Imports System.Drawing
Imports Light = Microsoft.VisualBasic.Activities
Imports SolbeLia.Library.Common

Namespace SolbeLia.ObveVik

  <ToolboxBitmap(GetType(CreateXmlDocument), "Notify_32x32.png")>
  <Designer("SolbeLia.ObveVik.Activities.NotifyDesigner, SolbeLia.ObveVik.Activities")>
  Public Class Notify
    Inherits ActivityBase


#Region " Fields "
    Private _innerSequence As New Sequence
    ''' <summary>
    ''' Holds the same wrapper that is pushed on the stack, so OnCompleted can still reach it after
    ''' popping.
    ''' </summary>
    Private _stringBuilder As New Variable(Of StringBuilderWrapper)
#End Region

#Region " Properties "
    Public ReadOnly Property Activities As Collection(Of Activity)
      Get
        Return _innerSequence.Activities
      End Get
    End Property
#End Region


#Region " Activity overrides "
    Protected Overrides Sub CacheMetadata(metadata As System.Activities.NativeActivityMetadata)
      MyBase.CacheMetadata(metadata)
      metadata.AddImplementationVariable(_stringBuilder)
      metadata.AddImplementationChild(_innerSequence)
    End Sub

    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)

      Dim stacks As New ResourceStacks(context)

      Dim obveVik As ObveVik.Api.ObveVik = stacks.ObveVik.Peek
      If obveVik IsNot Nothing Then
        ' Returns before MyBase.Execute and before anything is pushed, so the inner sequence never
        ' runs.
        If obveVik.CancellationToken.IsCancellationRequested Then
          'Do nothing
          Exit Sub
        End If
      End If

      MyBase.Execute(context)

      Dim stringBuilder As New StringBuilderWrapper
      _stringBuilder.Set(context, stringBuilder)


      Dim stringBuilderStack As ResourceStack(Of IStringBuilder) = stacks.StringBuilder
      ' Activities in the sequence that peek the string builder stack get this wrapper, unless
      ' they push their own on top.
      stringBuilderStack.Push(stringBuilder, Me)
      context.ScheduleActivity(_innerSequence, AddressOf Me.OnCompleted, AddressOf Me.FaultHandler)

    End Sub

    Protected Overrides Sub OnCompleted(context As System.Activities.NativeActivityContext, activity As System.Activities.ActivityInstance)

      Dim stacks As New ResourceStacks(context)

      'Pop the string builder so we have an empty stack.
      Dim stringBuilderStack As ResourceStack(Of IStringBuilder) = stacks.StringBuilder
      ' Popped before the text is used, which restores the stack to its state before Execute.
      stringBuilderStack.Pop(Me)

      'This is weird but we now have a reference to the object that has been pushed on the literal's stack.
      Dim stringBuilder = _stringBuilder.Get(context)

      ' An INotifier pushed by an enclosing activity wins. Otherwise the ObveVik object itself
      ' is the notifier.
      Dim notifier As INotifier = ResourceStack(Of INotifier).GetInstance(context).Peek

      If notifier Is Nothing Then

        Dim obveVik As Api.ObveVik = stacks.ObveVik.Peek
        notifier = obveVik

      End If

      ' With neither a notifier nor an ObveVik object on their stacks, the collected text is
      ' dropped.
      If notifier IsNot Nothing Then

        notifier.Notify(stringBuilder.ToString)

      End If

      'Dispose
      _stringBuilder.Set(context, Nothing)
      ' Disposed only after ToString, so the text has already been passed on.
      stringBuilder.Dispose()

      MyBase.OnCompleted(context, activity)
    End Sub

#End Region


  End Class

  ''' <summary>
  ''' Uses the Notify toolbox image and designer, and follows the same push, schedule and pop cycle.
  ''' </summary>
  <ToolboxBitmap(GetType(CreateXmlDocument), "Notify_32x32.png")>
  <Designer("SolbeLia.ObveVik.Activities.NotifyDesigner, SolbeLia.ObveVik.Activities")>
  Public Class WriteTrace
    Inherits ActivityBase


#Region " Fields "
    Private _innerSequence As New Sequence
    Private _stringBuilder As New Variable(Of StringBuilderWrapper)
#End Region

#Region " Properties "
    Public ReadOnly Property Activities As Collection(Of Activity)
      Get
        Return _innerSequence.Activities
      End Get
    End Property
#End Region


#Region " Activity overrides "
    Protected Overrides Sub CacheMetadata(metadata As System.Activities.NativeActivityMetadata)
      MyBase.CacheMetadata(metadata)
      metadata.AddImplementationVariable(_stringBuilder)
      metadata.AddImplementationChild(_innerSequence)
    End Sub

    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)

      Dim stacks As New ResourceStacks(context)

      Dim obveVik As Api.ObveVik = stacks.ObveVik.Peek
      If obveVik IsNot Nothing Then
        If obveVik.CancellationToken.IsCancellationRequested Then
          'Do nothing
          Exit Sub
        End If
      End If

      MyBase.Execute(context)

      Dim stringBuilder As New StringBuilderWrapper
      _stringBuilder.Set(context, stringBuilder)


      Dim stringBuilderStack As ResourceStack(Of IStringBuilder) = stacks.StringBuilder
      stringBuilderStack.Push(stringBuilder, Me)
      ' OnCompleted runs when the sequence finishes, and FaultHandler runs if it faults.
      context.ScheduleActivity(_innerSequence, AddressOf Me.OnCompleted, AddressOf Me.FaultHandler)

    End Sub

    Protected Overrides Sub OnCompleted(context As System.Activities.NativeActivityContext, activity As System.Activities.ActivityInstance)

      Dim stacks As New ResourceStacks(context)

      'Pop the string builder so we have an empty stack.
      Dim stringBuilderStack As ResourceStack(Of IStringBuilder) = stacks.StringBuilder
      stringBuilderStack.Pop(Me)

      'This is weird but we now have a reference to the object that has been pushed on the literal's stack.
      Dim stringBuilder = _stringBuilder.Get(context)

      ' Trace.Write adds no line break, so consecutive traces run together unless the text ends
      ' with one.
      Trace.Write(stringBuilder.ToString)

      'Dispose
      _stringBuilder.Set(context, Nothing)
      stringBuilder.Dispose()

      MyBase.OnCompleted(context, activity)
    End Sub

#End Region

  End Class

End Namespace
