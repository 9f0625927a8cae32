' Runs each child section of the profile's classification section as a subroutine against the
' current BOM row, and records which ones pass. Execute stores an enumerator over those sections
' in a workflow variable, pushes an empty condition, and calls InternalExecute. InternalExecute is
' both the loop step and the completion callback. It pops the condition left by the previous pass
' and applies the result. It then advances the enumerator, pushes a fresh condition set to true,
' and schedules the shared EvaluateClassification child again. Cancellation or an exhausted
' enumerator completes the activity.
Imports System.Activities
Imports System.Activities.Statements
Imports System.Activities.Expressions
Imports System.Collections.Generic
Imports System.Linq
Imports Light = Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Api
Imports System.Drawing
Imports System.Activities.Validation
Imports System.Activities.Hosting
Imports System.Activities.XamlIntegration
Imports System.Xaml
Imports Microsoft.VisualBasic

Namespace SolbeLia.ObveVik

  Public Class EvaluateClassifications
    Inherits ActivityBase


#Region " Fields "

    ''' <summary>
    ''' One child instance is reused for every section; its ActivityRef is reset before each
    ''' scheduling.
    ''' </summary>
    Private _runClassification As New EvaluateClassification
    Private _classifications As New Variable(Of IEnumerator(Of ActivitySection))

#End Region

#Region " Overrides "

    Protected Overrides Sub CacheMetadata(metadata As NativeActivityMetadata)
      MyBase.CacheMetadata(metadata)

      metadata.AddImplementationChild(_runClassification)
      metadata.AddImplementationVariable(_classifications)

    End Sub

    Protected Overrides Sub Execute(context As NativeActivityContext)
      MyBase.Execute(context)

      Dim stacks As New ResourceStacks(context)

      Dim obveVik = stacks.ObveVik.Peek

      Dim sections As ProfileSectionCollection

      sections = DirectCast(obveVik.DocumentManagerMode.Application.Profile.Root.Activities.Classification, ProfileSection).Children

      'Set the variable to our enumerator
      Dim activities As IEnumerable(Of ActivitySection) = sections.Select(Function(s As ProfileSection) CType(s, ActivitySection))
      ' Kept in a workflow variable so the enumerator position survives between the callbacks of
      ' successive passes.
      _classifications.Set(context, activities.GetEnumerator)

      'Set a condition because we are going to execute a subroutine.
      stacks.Condition.Push(Nothing, Me)

      InternalExecute(context, Nothing)

    End Sub

    Private Sub InternalExecute(context As System.Activities.NativeActivityContext, instance As System.Activities.ActivityInstance)

      Dim stacks As New ResourceStacks(context)

      Dim obveVik = stacks.ObveVik.Peek
      ' Checked at the start of every pass, so cancellation stops the loop between sections.
      If obveVik.CancellationToken.IsCancellationRequested Then
        MyBase.OnCompleted(context, instance)
        Exit Sub
      End If

      'No more activities to check so exit.
      Dim enumerator = _classifications.Get(context)
      Dim bomRow = stacks.BomRow.Peek

      'Condition passes result
      Dim condition = stacks.Condition.Pop(Me)
      ' Execute pushes Nothing and later passes push a Condition object. This branch therefore
      ' clears classifications left on the row, its document and its configuration from earlier
      ' runs.
      If condition Is Nothing Then

        'Clear the current classification because the previous evaluated to false.
        If bomRow IsNot Nothing Then
          bomRow.Classifications.Clear()
          bomRow.ReferencedConfiguration.Classifications.Clear()
          bomRow.ReferencedDocument.Classifications.Clear()
        End If

      ElseIf condition.Value Then

        'Add the classification to the bom
        Dim classification As New SolbeLia.ObveVik.Api.Classification(enumerator.Current)
        ' A true condition means the subroutine for enumerator.Current passed. The classification
        ' is then stored under its Id on the row, the document and the configuration alike.
        If bomRow IsNot Nothing Then
          bomRow.Classifications.Add(classification.Id, classification)
          bomRow.ReferencedDocument.Classifications.Add(classification.Id, classification)
          bomRow.ReferencedConfiguration.Classifications.Add(classification.Id, classification)
        End If

      End If


      ' Current is read only after MoveNext has returned True; on the first pass the condition was
      ' Nothing, so Current was not touched above.
      If enumerator.MoveNext Then

        Dim activity = enumerator.Current

        _runClassification.ActivityRef = CType(activity, XmlElementSection).Id
        Dim c As New Condition
        stacks.Condition.Push(c, Me)
        ' InternalExecute reads this value when the child completes, and adds the classification
        ' only if it is still true.
        c.Value = True 'exec the activity

        ' InternalExecute is the completion callback, so the loop advances by one section per
        ' scheduled run.
        context.ScheduleActivity(_runClassification, AddressOf Me.InternalExecute)

      Else
        MyBase.OnCompleted(context, instance)
      End If

    End Sub

#End Region

  End Class

End Namespace
