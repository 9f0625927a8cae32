Imports System.Activities
Imports System.Activities.Statements
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Api
Imports System.Drawing
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik

Namespace SolbeLia.ObveVik


    ''' <summary>
    ''' Configures an <see cref="Api.ObveVik" /> application object to be used within
    ''' the current workflow.
    ''' </summary>
    <Designer("SolbeLia.ObveVik.Activities.UsingObveVikDesigner, SolbeLia.ObveVik.Activities")>
  Public Class UsingObveVik
    Inherits ActivityBase

#Region " Properties "

    Private _innerSequence As New Sequence
    Private _shouldPopSelection As Boolean = False


    ''' <summary>
    ''' Gets the activity collection of the inner sequence.
    ''' </summary>
    ''' <value>The activity collection of the inner sequence.</value>
    Public ReadOnly Property Activities As Collection(Of Activity)
      Get
        Return _innerSequence.Activities
      End Get
    End Property

    Private _ObveVik As InArgument(Of ObveVik.Api.ObveVik)

    ''' <summary>
    ''' Gets or sets the <see cref="Api.ObveVik" /> object.
    ''' </summary>
    ''' <value>The <see cref="Api.ObveVik" /> object.</value>
    Public Property ObveVik() As InArgument(Of ObveVik.Api.ObveVik)
      Get
        Return _ObveVik
      End Get
      Set(ByVal value As InArgument(Of ObveVik.Api.ObveVik))
        _ObveVik = value
      End Set
    End Property

#End Region

#Region " Method Overrides "

    Protected Overrides Sub CacheMetadata(metadata As System.Activities.NativeActivityMetadata)
      MyBase.CacheMetadata(metadata)

      metadata.AddImplementationChild(_innerSequence)
    End Sub

    Protected Overrides Sub Execute(context As NativeActivityContext)
      MyBase.Execute(context)

      Dim stacks As New ResourceStacks(context)

      Dim obveVikObject As ObveVik.Api.ObveVik = Me.ObveVik.Get(context)

      ' Fails early because many nested activities peek the ObveVik stack and use the result
      ' without a Nothing check.
      If obveVikObject Is Nothing Then Throw New InvalidOperationException("ObveVik variable is not set in UsingObveVik activity.")

      ' Matched by PopResources in OnCompleted, after the pushes below have been undone.
      obveVikObject.PushResources(stacks)

      stacks.ObveVik.Push(obveVikObject, Me)
      ' The ObveVik object is the outermost variable source. ForEachSelection and
      ' UpdateVariables push on top of it.
      stacks.VariableSource.Push(obveVikObject, Me)

      'Create Root row.
      Dim row = obveVikObject.DocumentManagerMode.CreateRootRow()
      ' Root row for the BomRow.Peek calls in CreateBomRow, ComponentCount, UpdateVariables and
      ' the evaluators.
      stacks.BomRow.Push(row, Me)


      ' Even when cancelled, OnCompleted is still called so that every push above is matched by a
      ' pop.
      If obveVikObject.CancellationToken.IsCancellationRequested Then

        'Do nothing
        OnCompleted(context, Nothing)

      Else

        context.ScheduleActivity(_innerSequence, AddressOf Me.OnCompleted, AddressOf Me.FaultHandler)

      End If

    End Sub

    ''' <summary>
    ''' Pops in reverse order of Execute: row, source, ObveVik object, then resources.
    ''' </summary>
    Protected Overrides Sub OnCompleted(context As System.Activities.NativeActivityContext, activity As System.Activities.ActivityInstance)

      Dim stacks As New ResourceStacks(context)

      'Remove root row
      stacks.BomRow.Pop(Me)

      'Remove the source.
      stacks.VariableSource.Pop(Me)

      'Remove configuration
      Dim obveVikObject As ObveVik.Api.ObveVik = stacks.ObveVik.Pop(Me)
      obveVikObject.PopResources(stacks)

      MyBase.OnCompleted(context, activity)
    End Sub

#End Region

  End Class

End Namespace
