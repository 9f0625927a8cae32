Imports System.Activities.Statements
Imports System.Activities
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace SolbeLia.ObveVik
  ''' <summary>
  ''' Subtracts the numbers written by its inner activities in order and appends the result to the
  ''' enclosing builder.
  ''' </summary>
  <Designer("SolbeLia.ObveVik.Activities.AddDesigner, SolbeLia.ObveVik.Activities")>
  Public NotInheritable Class Subtract
    Inherits ActivityBase

    ' Inner activities container
    Private _innerSequence As Sequence = New Sequence

    ' A Variable<T> that will store the object we are working with
    Private _subtracter As Variable(Of Subtracter) = New Variable(Of Subtracter)

    ' Expose our inner activities to the designer
    Public ReadOnly Property Activities() As Collection(Of Activity)
      Get
        Return _innerSequence.Activities
      End Get
    End Property

    Protected Overrides Sub CacheMetadata(ByVal metadata As NativeActivityMetadata)
      MyBase.CacheMetadata(metadata)
      ' Declare internal variables and store object into metadata
      metadata.AddImplementationVariable(_subtracter)

      ' Declare internal activities and store object into metadata
      metadata.AddImplementationChild(_innerSequence)
    End Sub

    Protected Overrides Sub Execute(ByVal context As NativeActivityContext)
      MyBase.Execute(context)

      ' Create and store default implementation of out object
      Dim currentSubtracter As Subtracter = New Subtracter
      _subtracter.Set(context, currentSubtracter)

      Dim resourceStacks As ResourceStacks = New ResourceStacks(context)
      ' Pushing the subtracter as a builder makes the inner activities' Append calls feed their
      ' numbers into it.
      resourceStacks.StringBuilder.Push(currentSubtracter, Me)

      ' Schedule inner activities
      context.ScheduleActivity(_innerSequence, AddressOf OnCompleted, AddressOf OnInnerFaulted)

    End Sub

    Protected Overrides Sub OnCompleted(ByVal context As NativeActivityContext, activity As ActivityInstance)
      Dim resourceStacks As ResourceStacks = New ResourceStacks(context)
      ' Popped before Peek so the result goes to the enclosing builder and not back into the
      ' subtracter.
      resourceStacks.StringBuilder.Pop(Me)

      Dim currentSubtracter As Subtracter = _subtracter.Get(context)
      Dim builder = resourceStacks.StringBuilder.Peek()
      If builder IsNot Nothing Then
        ' If no number was parsed, this appends an empty string.
        builder.Append(currentSubtracter.ToString())
      End If

      currentSubtracter.Dispose()

      MyBase.OnCompleted(context, activity)
    End Sub

    ' Takes the subtracter off the builder stack when an inner activity faults; the fault still propagates.
    Private Sub OnInnerFaulted(ByVal faultContext As NativeActivityFaultContext, ByVal propagatedException As Exception, ByVal propagatedFrom As ActivityInstance)
      Dim resourceStacks As ResourceStacks = New ResourceStacks(faultContext)
      resourceStacks.StringBuilder.Pop(Me)
      _subtracter.Get(faultContext).Dispose()
    End Sub

  End Class

End Namespace
