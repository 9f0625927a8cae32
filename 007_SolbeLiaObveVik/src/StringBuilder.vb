Option Explicit On
Option Infer On
Imports System
Imports System.Activities
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports SolbeLia.ObveVik.Api
Imports System.Activities.Statements

Namespace SolbeLia.ObveVik

  ''' <summary>
  ''' Collects the text written by its inner activities and, when they finish, appends it to the
  ''' enclosing builder, so builders can nest.
  ''' </summary>
  <Designer("SolbeLia.ObveVik.Activities.StringBuilderDesigner, SolbeLia.ObveVik.Activities")>
  <ToolboxBitmap(GetType(StringBuilder), "Rename_32x32.png")>
  Public NotInheritable Class StringBuilder
    Inherits ActivityBase

    ' Inner activities container
    Private _innerSequence As Sequence = New Sequence

    ' A Variable<T> that will store the object we are working with
    Private _stringBuilder As Variable(Of StringBuilderWrapper) = New Variable(Of StringBuilderWrapper)

    Public ReadOnly Property Activities() As Collection(Of Activity)
      Get
        Return _innerSequence.Activities
      End Get
    End Property

    Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
      MyBase.CacheMetadata(metadata)

      ' Declare internal activities and store object into metadata
      metadata.AddImplementationChild(_innerSequence)

      ' Declare internal variables and store object into metadata
      metadata.AddImplementationVariable(_stringBuilder)

    End Sub

    Protected Overrides Sub Execute(context As NativeActivityContext)
      Dim resourceStacks As ResourceStacks = New ResourceStacks(context)
      Dim currentObveVik As Api.ObveVik = resourceStacks.ObveVik.Peek
      If currentObveVik IsNot Nothing Then
        ' On a cancelled job nothing is pushed or scheduled, so no inner activity runs and the
        ' enclosing builder receives nothing.
        If currentObveVik.CancellationToken.IsCancellationRequested Then
          Return
        End If
      End If

      MyBase.Execute(context)

      ' Create and store default implementation of out object
      Dim sb As StringBuilderWrapper = New StringBuilderWrapper()
      _stringBuilder.Set(context, sb)

      Dim stringBuilderStack = resourceStacks.StringBuilder
      ' While this builder is on top of the stack, every inner activity's Append goes into it,
      ' until OnCompleted pops it.
      stringBuilderStack.Push(sb, Me)

      ' Schedule inner activities
      context.ScheduleActivity(_innerSequence, AddressOf OnCompleted, AddressOf FaultHandler)
    End Sub

    Protected Overrides Sub OnCompleted(context As NativeActivityContext, activity As ActivityInstance)
      Dim value As StringBuilderWrapper = _stringBuilder.Get(context)
      Dim resourceStacks As ResourceStacks = New ResourceStacks(context)
      Dim stringBuilderStack = resourceStacks.StringBuilder

      ' We need to pop the result off the stack so it isn't passed on
      stringBuilderStack.Pop(Me)

      ' Pop must come before Peek; otherwise Peek would return this builder and its text would be
      ' appended to itself.
      If stringBuilderStack.Peek IsNot Nothing Then
        stringBuilderStack.Peek.Append(value.ToString())
      End If

      stringBuilderStack = Nothing
      _stringBuilder.Set(context, Nothing)
      ' Disposed only after its text has been copied to the enclosing builder.
      value.Dispose()

      MyBase.OnCompleted(context, activity)
    End Sub

  End Class

End Namespace
