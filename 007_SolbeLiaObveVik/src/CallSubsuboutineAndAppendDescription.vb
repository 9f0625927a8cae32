' Declares three activities built on CallSubroutine. EvaluateClassification and EvaluateValidation
' add only toolbox and designer attributes. ValidationMessage runs the referenced subroutine. When
' the condition on top of the condition stack is then true, it appends the description of the
' referenced profile section as a line to the current string builder. It reads the ObveVik object,
' the condition and the string builder from the resource stacks, so an enclosing activity must
' have pushed them.
Imports Light = SolbeLia.ObveVik.Activities
Imports Microsoft.VisualBasic.Activities
Imports System.Activities
Imports System.ComponentModel
Imports System.Drawing
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Api

Namespace SolbeLia.ObveVik

  <ToolboxBitmap(GetType(CreateXmlDocument), "Notify_32x32.png")>
  <Designer("SolbeLia.ObveVik.Activities.EvaluateClassificationDesigner, SolbeLia.ObveVik.Activities")>
  Public Class EvaluateClassification
    Inherits CallSubroutine

    Public Sub New()

    End Sub

    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
      MyBase.Execute(context)

    End Sub

  End Class

  <ToolboxBitmap(GetType(CreateXmlDocument), "Notify_32x32.png")>
  <Designer("SolbeLia.ObveVik.Activities.EvaluateValidationDesigner, SolbeLia.ObveVik.Activities")>
  Public Class EvaluateValidation
    Inherits CallSubroutine

  End Class

  <ToolboxBitmap(GetType(CreateXmlDocument), "Notify_32x32.png")>
  <Designer("SolbeLia.ObveVik.Activities.EvaluateValidationDesigner, SolbeLia.ObveVik.Activities")>
  Public Class ValidationMessage
    Inherits CallSubroutine

    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
      MyBase.Execute(context)

      Dim stacks As New ResourceStacks(context)

      Dim obveVik As ObveVik.Api.ObveVik = stacks.ObveVik.Peek
      If obveVik IsNot Nothing Then

        'Get the activity
        Dim activity As System.Activities.Activity = obveVik.GetActivity(Me.ActivityRef)

        If activity IsNot Nothing Then

          'Get the values from the definition
          MyBase.Execute(context)

        End If

        ' Read after the subroutine has run, so the description depends on the outcome left on the
        ' condition stack.
        If stacks.Condition.Peek.Value Then

          Dim sb = stacks.StringBuilder.Peek
          If sb IsNot Nothing Then

            'Get from Definition
            Dim vse As ActivitySection = CType(obveVik.GetProfileSection(Me.ActivityRef), ActivitySection)
            ' The profile section named by ActivityRef is cast to ActivitySection to get its
            ' description.
            sb.AppendLine(vse.Description)

          End If

        End If

        ' Completes in the same pass, because nothing is scheduled after the description is
        ' written.
        MyBase.OnCompleted(context, Nothing)

      End If

    End Sub

  End Class

End Namespace
