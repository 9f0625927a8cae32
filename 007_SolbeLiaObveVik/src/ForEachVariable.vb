' Runs its inner sequence once for each variable of the variable source on top of the resource
' stacks. When VariableGroupRef is set, only variables whose section's parent id equals it are
' run. Each matching variable is pushed on the Variable stack for its iteration, so child
' activities such as the current-variable readers can see it. InternalExecute serves both as the
' loop step and as the completion callback of each iteration.
Option Explicit On
Option Infer On
Imports System
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Api
Imports System.Activities.Statements
Imports System.Drawing

Namespace SolbeLia.ObveVik

  <Designer("SolbeLia.ObveVik.Activities.ForEachVariableDesigner, SolbeLia.ObveVik.Activities")>
  <ToolboxBitmap(GetType(ForEachVariable), "Refresh_32x32.png")>
  Public Class ForEachVariable
    Inherits ActivityBase


    <Browsable(False)>
    Public Property VariableGroupRef As String

    '' Inner activities container
    Private _innerSequence As Sequence = New Sequence

    '' A Variable<T> that will store the enumerator so it can be passed between InternalExecute calls
    Private _enumerator As Variable(Of IEnumerator(Of VariableProxy)) = New Variable(Of IEnumerator(Of VariableProxy))

    Public ReadOnly Property Activities() As Collection(Of Activity)
      Get
        Return _innerSequence.Activities
      End Get
    End Property

    Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
      MyBase.CacheMetadata(metadata)

      '' Declare internal variables and store object into metadata
      metadata.AddImplementationVariable(_enumerator)

      '' Declare internal activities and store object into metadata
      metadata.AddImplementationChild(_innerSequence)
    End Sub

    Protected Overrides Sub Execute(context As NativeActivityContext)
      Dim resourceStacks As ResourceStacks = New ResourceStacks(context)
      Dim currentObveVik As ObveVik.Api.ObveVik = resourceStacks.ObveVik.Peek
      If currentObveVik IsNot Nothing Then
        If currentObveVik.CancellationToken.IsCancellationRequested Then
          Return
        End If
      End If

      MyBase.Execute(context)

      Dim variableGroup As IVariableSource = resourceStacks.VariableSource.Peek

      If variableGroup IsNot Nothing Then
        ' A placeholder is pushed so that the first InternalExecute has an entry to pop, keeping
        ' one push per pop through the loop.
        resourceStacks.Variable.Push(Nothing, Me)
        _enumerator.Set(context, variableGroup.Variables.GetEnumerator())
        InternalExecute(context, Nothing)

      End If
    End Sub

    Private Sub InternalExecute(context As NativeActivityContext, activity As ActivityInstance)
      Dim resourceStacks As ResourceStacks = New ResourceStacks(context)
      resourceStacks.Variable.Pop(Me)
      Dim enumerator As IEnumerator(Of VariableProxy) = _enumerator.Get(context)
      Dim moveNext = enumerator.MoveNext()
      If moveNext Then
        ' When VariableGroupRef is set, every Definition reached must be a ProfileSection, since
        ' DirectCast throws otherwise.
        If (String.IsNullOrEmpty(Me.VariableGroupRef)) OrElse DirectCast(enumerator.Current.Definition, ProfileSection).Parent.Id = Me.VariableGroupRef Then
          resourceStacks.Variable.Push(enumerator.Current, Me)
          context.ScheduleActivity(_innerSequence, AddressOf InternalExecute, AddressOf Me.onFaulted)
        Else
          ' Skipped variables still push a placeholder, and consecutive skips are walked by direct
          ' recursion rather than by scheduling.
          resourceStacks.Variable.Push(Nothing, Me)
          InternalExecute(context, activity)

        End If
      Else
        ' Reached after the last entry has already been popped above, so the Variable stack is
        ' back to its state before Execute.
        MyBase.OnCompleted(context, activity)
      End If
    End Sub

    ''' <summary>
    ''' Only traces the exception; without HandleFault the fault keeps propagating.
    ''' </summary>
    Private Sub onFaulted(context As NativeActivityFaultContext, e As Exception, activity As ActivityInstance)
      Trace.WriteLine(e.ToString())
    End Sub

  End Class
End Namespace
