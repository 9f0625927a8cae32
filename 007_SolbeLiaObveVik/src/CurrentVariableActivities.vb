' Three activities that read the current variable from the shared resource stacks.
' CurrentVariableValue pushes its own builder for its inner sequence. When that sequence finishes,
' it pops the builder and appends the top variable's value, read under its own ValueSource, to
' whichever builder is now on top. CurrentVariableName appends the top variable's definition name
' without running children. CurrentVariableIsEmpty writes to the top Condition whether the current
' value is null or empty, and treats a missing variable as empty. All of them rely on an enclosing
' activity, such as ForEachVariable, having pushed a variable.
Option Explicit On
Option Infer On
Imports System.Activities
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports SolbeLia.ObveVik.Api
Imports System.Activities.Statements

Namespace SolbeLia.ObveVik
  <ToolboxBitmap(GetType(CurrentVariableValue), "Properties_32x32")>
  <Designer("SolbeLia.ObveVik.Activities.CurrentVariableDesigner, SolbeLia.ObveVik.Activities")>
  Public Class CurrentVariableValue
    Inherits ActivityBase

    ' Inner activities container
    Private _innerSequence As Sequence = New Sequence

    Private _stringBuilder As Variable(Of StringBuilderWrapper) = New Variable(Of StringBuilderWrapper)

    ''' <summary>
    ''' Value source applied to the current variable only while its value is read in OnCompleted.
    ''' </summary>
    Public Property ValueSource As Api.VariableValueSource

    Public ReadOnly Property Activities() As Collection(Of Activity)
      Get
        Return _innerSequence.Activities
      End Get
    End Property

    Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
      MyBase.CacheMetadata(metadata)
      ' Declare internal activities and store object into metadata
      metadata.AddImplementationChild(_innerSequence)

      ' Declare internal variables and store into metadata
      metadata.AddImplementationVariable(_stringBuilder)
    End Sub

    Protected Overrides Sub Execute(context As NativeActivityContext)

      Dim resourceStacks As ResourceStacks = New ResourceStacks(context)
      Dim currentObveVik As Api.ObveVik = resourceStacks.ObveVik.Peek
      ' A cancelled run returns before the base Execute, so no builder is pushed and no child is
      ' scheduled.
      If currentObveVik IsNot Nothing Then
        If currentObveVik.CancellationToken.IsCancellationRequested Then
          Return
        End If
      End If

      MyBase.Execute(context)

      Dim sb As StringBuilderWrapper = New StringBuilderWrapper()
      _stringBuilder.Set(context, sb)

      Dim stringBuilders = resourceStacks.StringBuilder
      ' Pushed so that children append into this activity's builder rather than the enclosing one;
      ' OnCompleted pops it again.
      stringBuilders.Push(sb, Me)

      context.ScheduleActivity(_innerSequence, AddressOf OnCompleted, AddressOf FaultHandler)

    End Sub

    Protected Overrides Sub OnCompleted(context As NativeActivityContext, activity As ActivityInstance)
      Dim resourceStacks As ResourceStacks = New ResourceStacks(context)

      Dim stringBuilders = resourceStacks.StringBuilder
      ' Popping first makes the following Peek return the enclosing builder, which is the one that
      ' receives the value.
      stringBuilders.Pop(Me)

      Dim currentVariableValue As Api.VariableProxy = resourceStacks.Variable.Peek()
      Dim value As StringBuilderWrapper = _stringBuilder.Get(context)

      If currentVariableValue IsNot Nothing Then
        Dim builder = stringBuilders.Peek
        If builder IsNot Nothing Then
          ' The proxy on the stack is shared with other readers, so its ValueSource is swapped
          ' only for this Value read and then restored.
          Dim currentValueSource As VariableValueSource = currentVariableValue.ValueSource
          currentVariableValue.ValueSource = Me.ValueSource
          builder.Append(currentVariableValue.Value)
          currentVariableValue.ValueSource = currentValueSource
        End If
      End If

      ' The per-execution builder is disposed and the variable cleared once the value has been
      ' appended.
      value.Dispose()
      _stringBuilder.Set(context, Nothing)


      MyBase.OnCompleted(context, activity)
    End Sub
  End Class

  ''' <summary>
  ''' Derives from NativeActivity directly and has no cancellation check; it appends Definition.Name
  ''' only when both a builder and a variable are on their stacks.
  ''' </summary>
  <ToolboxBitmap(GetType(CurrentVariableName), "Properties_32x32")>
  Public Class CurrentVariableName
    Inherits NativeActivity

    ' Do not support executing a retrieving variable name as SOURCE - therefore, do not implement an inner sequence.

    Protected Overrides Sub Execute(ByVal context As System.Activities.NativeActivityContext)

      Dim resourceStacks As ResourceStacks = New ResourceStacks(context)
      Dim builder = resourceStacks.StringBuilder.Peek
      If builder IsNot Nothing Then
        Dim currentVariableValue = resourceStacks.Variable.Peek()
        If currentVariableValue IsNot Nothing Then builder.Append(currentVariableValue.Definition.Name)
      End If
    End Sub
  End Class

  <ToolboxBitmap(GetType(VariableValue), "Properties_32x32")>
  <Designer("SolbeLia.ObveVik.Activities.CurrentVariableDesigner, SolbeLia.ObveVik.Activities")>
  Public NotInheritable Class CurrentVariableIsEmpty
    Inherits ActivityBase

    ' Do not execute as a source - can only be compared - therefore, do not implement _innerSequence

    Protected Overrides Sub CacheMetadata(ByVal metadata As System.Activities.NativeActivityMetadata)
      MyBase.CacheMetadata(metadata)

    End Sub

    ''' <summary>
    ''' No child is scheduled, so the condition is set synchronously and the base OnCompleted is
    ''' called here with no activity instance.
    ''' </summary>
    Protected Overrides Sub Execute(ByVal context As System.Activities.NativeActivityContext)

      Dim resourceStacks As ResourceStacks = New ResourceStacks(context)
      Dim currentObveVik As Api.ObveVik = resourceStacks.ObveVik.Peek
      If currentObveVik IsNot Nothing Then
        If currentObveVik.CancellationToken.IsCancellationRequested Then
          Return
        End If
      End If
      MyBase.Execute(context)

      Dim currentVariableValue As Api.VariableProxy = resourceStacks.Variable.Peek()
      Dim currentCondition As Condition = resourceStacks.Condition.Peek
      If currentCondition IsNot Nothing Then
        ' A missing variable yields Nothing, so the condition becomes True both when there is no
        ' variable and when the value is null or empty.
        Dim value As String = If(currentVariableValue IsNot Nothing, currentVariableValue.Value, Nothing)
        currentCondition.Value = String.IsNullOrEmpty(value)
      End If
      MyBase.OnCompleted(context, Nothing)
    End Sub
  End Class

End Namespace
