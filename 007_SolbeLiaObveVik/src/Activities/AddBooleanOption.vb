' Workflow activity that builds a boolean prompt option whose starting value comes from the Value
' argument. The prompt text and the Result output are handled by the shared AddPromptOption base.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Library.Controls

Namespace SolbeLia.ObveVik.Activities

  <ActivityGroup("User Interaction")>
  Public Class AddBooleanOption
    Inherits AddPromptOption(Of IBooleanOption)

    <RequiredArgument>
    <Category("Input")>
    <Description("Initial value of the boolean option.")>
    Public Property Value As InArgument(Of Boolean) = New InArgument(Of Boolean)(New Microsoft.VisualBasic.Activities.VisualBasicValue(Of Boolean)("False"))

    Protected Overrides Function GetItem(c As NativeActivityContext) As IPromptOption
      Return New BooleanSetting With {.Value = Me.Value.Get(c)}
    End Function

  End Class

End Namespace
