' Validates each variable of the current BOM row. It runs the validation subroutine named in the
' variable's definition and, when the condition comes back true, attaches a validation error built
' from that section. Execute pushes empty condition and variable entries. InternalExecute, called
' directly and as the completion callback, pops both and creates the enumerator over the row's
' variables on its first pass. It records the previous result, then pushes the next variable and a
' condition and schedules the shared CallSubroutine child. Variables without a validation
' reference are stepped past by a direct recursive call.
Imports System.Activities
Imports System.Activities.Statements
Imports System.Activities.Expressions
Imports System.Collections.Generic
Imports Light = Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Api
Imports System.Activities.Validation
Imports System.Activities.Hosting
Imports System.Activities.XamlIntegration
Imports System.Xaml
Imports Microsoft.VisualBasic

Namespace SolbeLia.ObveVik

  Public Class EvaluateValidations
    Inherits ActivityBase

    Private _runValidation As New CallSubroutine
    Private _variables As New Variable(Of IEnumerator(Of VariableProxy))

    Protected Overrides Sub CacheMetadata(metadata As System.Activities.NativeActivityMetadata)
      MyBase.CacheMetadata(metadata)
      metadata.AddImplementationChild(_runValidation)
      metadata.AddImplementationVariable(_variables)
    End Sub

    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
      MyBase.Execute(context)
      Dim stacks As New ResourceStacks(context)
      Dim obveVik = stacks.ObveVik.Peek

      'Push null so we can pop it during execution
      stacks.Condition.Push(Nothing, Me)
      stacks.Variable.Push(Nothing, Me)

      InternalExecute(context, Nothing)

    End Sub

    Private Sub InternalExecute(context As System.Activities.NativeActivityContext, instance As System.Activities.ActivityInstance)

      Dim stacks As New ResourceStacks(context)
      Dim obveVik = stacks.ObveVik.Peek

      If obveVik.CancellationToken.IsCancellationRequested Then
        MyBase.OnCompleted(context, instance)
        Exit Sub

      End If

      Dim condition = stacks.Condition.Pop(Me)
      stacks.Variable.Pop(Me)

      'First go do any validations
      Dim variables = _variables.Get(context)

      ' Without a BOM row nothing is validated and the activity completes.
      Dim source As Api.IVariableSource = stacks.BomRow.Peek
      If source Is Nothing Then
        MyBase.OnCompleted(context, instance)
        Exit Sub
      End If

      ' The variable is empty only on the first pass, so the enumerator is created once and kept
      ' across callbacks.
      If variables Is Nothing Then
        variables = source.Variables.GetEnumerator
        _variables.Set(context, variables)
      End If

      ' Nothing marks the first pass or a variable with no validation reference. Only a Condition
      ' pushed before scheduling the subroutine can add an error.
      If condition IsNot Nothing Then
        If condition.Value Then
          'For each criteria in the definition add an error.
          Dim vse As ActivitySection = CType(DirectCast(obveVik.DocumentManagerMode.Application.Profile.Root, ProfileSection).FindChild(variables.Current.Definition.ValidationActivityRef), ActivitySection)

          Dim r As New SolbeLia.ObveVik.Api.ValidationError(vse)
          variables.Current.AddValidationError(r)

        End If
      End If

      'Next evalute the current if there is one.
      If variables.MoveNext Then

        ' Pushed so the scheduled subroutine can see the variable under validation. Errors from an
        ' earlier run are cleared before it starts.
        stacks.Variable.Push(variables.Current, Me)
        variables.Current.ClearValidationErrors()

        If String.IsNullOrEmpty(variables.Current.Definition.ValidationActivityRef) Then

          ' With no subroutine to run, this Nothing pairs with the Pop in the recursive call,
          ' which moves straight on to the next variable.
          stacks.Condition.Push(Nothing, Me)
          InternalExecute(context, instance)

        Else

          Dim c As New Condition
          stacks.Condition.Push(c, Me)

          _runValidation.ActivityRef = variables.Current.Definition.ValidationActivityRef

          context.ScheduleActivity(_runValidation, AddressOf Me.InternalExecute)

        End If

      Else

        MyBase.OnCompleted(context, instance)

      End If

    End Sub


  End Class

End Namespace
