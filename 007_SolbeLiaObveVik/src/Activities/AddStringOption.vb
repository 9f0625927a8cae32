' Workflow activity that builds a string prompt option from the Value argument. AddPromptOption
' then assigns the prompt text and writes the option to Result.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Library.Controls

Namespace SolbeLia.ObveVik.Activities

  <ActivityGroup("User Interaction")>
  Public Class AddStringOption
    Inherits AddPromptOption(Of IStringOption)

    <RequiredArgument>
    <Category("Input")>
    <Description("Initial value of the string option.")>
    Public Property Value As InArgument(Of String) = New InArgument(Of String)(New Microsoft.VisualBasic.Activities.VisualBasicValue(Of String)(""))

    Protected Overrides Function GetItem(c As NativeActivityContext) As IPromptOption
      Return New StringSetting With {.Value = Me.Value.Get(c)}
    End Function

  End Class

End Namespace
