Imports System.Activities
Imports System.Activities.Statements
Imports System.Activities.Expressions
Imports System.Collections.Generic
Imports System.Linq
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Api
Imports System.Drawing
Imports System.Activities.Validation
Imports System.Activities.Hosting
Imports System.Activities.XamlIntegration
Imports System.Xaml
Imports Microsoft.VisualBasic
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik

  ''' <summary>
  ''' Runs the profile's OnVariableValueChangedActivityRef subroutine once per configuration of the
  ''' current row's document.
  ''' </summary>
  Public Class UpdateVariables
    Inherits ActivityBase

#Region " Fields "

    Private _callSubroutine As New CallSubroutine With {.PassObveVikInsteadOfResources = True}
    Private _enumerator As New Variable(Of IEnumerator(Of SolbeLia.Interfaces.Cad.IConfiguration))

#End Region

#Region " Overrides "

    Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
      MyBase.CacheMetadata(metadata)
      metadata.AddImplementationChild(_callSubroutine)
      metadata.AddImplementationVariable(_enumerator)
    End Sub

    Protected Overrides Sub Execute(context As NativeActivityContext)

      Dim stacks As New ResourceStacks(context)

      Dim obveVik = stacks.ObveVik.Peek

      ' Exits before MyBase.Execute when cancelled. Assumes a ObveVik object is on the stack.
      If obveVik.CancellationToken.IsCancellationRequested Then
        'Do nothing
        Exit Sub
      End If

      'Look up the activity.
      Dim activityRef As String
      activityRef = obveVik.DocumentManagerMode.Application.Profile.Root.Modes.Properties.OnVariableValueChangedActivityRef

      ' With no subroutine configured, the activity ends here without iterating configurations.
      If String.IsNullOrEmpty(activityRef) = False Then

        'set a new activity
        _callSubroutine.ActivityRef = activityRef

        'Create a new enumerator.
        Dim enumerator As IEnumerator(Of SolbeLia.Interfaces.Cad.IConfiguration)

        Dim bomRow = stacks.BomRow.Peek
        ' Needs a BomRow on the stack with a referenced document. UsingObveVik supplies the
        ' root row.
        enumerator = bomRow.ReferencedDocument.Document.Configurations.Values.GetEnumerator

        'Set the variable to our enumerator
        _enumerator.Set(context, enumerator)

        MyBase.Execute(context)

        'Push value so we know we are evaluating an SubBomRows.
        stacks.VariableSource.Push(Nothing, Me)

        ' The Nothing pushed above balances the first Pop in InternalExecute.
        InternalExecute(context, Nothing)

      End If

    End Sub

    Private Sub InternalExecute(context As System.Activities.NativeActivityContext, instance As System.Activities.ActivityInstance)

      Dim stacks As New ResourceStacks(context)

      'Pop from the stack.
      'There is no way to have a variables source context without popping and
      'scheduling the activity.
      stacks.VariableSource.Pop(Me)

      Dim obveVik = stacks.ObveVik.Peek
      ' Checked between configurations, so a cancelled run stops after the current subroutine
      ' finishes.
      If obveVik.CancellationToken.IsCancellationRequested Then
        MyBase.OnCompleted(context, instance)
        Exit Sub
      End If

      Dim enumerator = _enumerator.Get(context)
      If enumerator.MoveNext Then
        ' The same child instance runs once per configuration. The loop ends when MoveNext returns
        ' False.
        ' A configuration is no variable source; the empty entry pairs with the Pop of the next pass.
        stacks.VariableSource.Push(Nothing, Me)
        context.ScheduleActivity(_callSubroutine, AddressOf Me.InternalExecute)
      Else
        MyBase.OnCompleted(context, instance)
      End If

    End Sub

#End Region

  End Class

End Namespace
