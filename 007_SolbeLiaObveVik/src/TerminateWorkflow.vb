Imports System.Activities

Namespace SolbeLia.ObveVik

  Public Class TerminateWorkflow
    Inherits ActivityBase

    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
      MyBase.Execute(context)

      Dim stacks As New ResourceStacks(context)
      Dim obveVik As ObveVik.Api.ObveVik = stacks.ObveVik.Peek
      ' Does nothing without a ObveVik object on the stack. Termination itself is left to that
      ' object.
      If obveVik IsNot Nothing Then
        obveVik.TerminateWorkflow()
      End If

    End Sub

  End Class

End Namespace
