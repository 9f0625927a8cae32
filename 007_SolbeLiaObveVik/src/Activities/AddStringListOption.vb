' Workflow activity that builds a string-list prompt option from an initial text Value and a
' display Height. The prompt text and Result are left to AddPromptOption.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Library.Controls

Namespace SolbeLia.ObveVik.Activities

  <ActivityGroup("User Interaction")>
  Public Class AddStringListOption
    Inherits AddPromptOption(Of IStringListOption)

    <RequiredArgument>
    <Category("Input")>
    <Description("Initial value of the string option.")>
    Public Property Value As InArgument(Of String) = New InArgument(Of String)(New Microsoft.VisualBasic.Activities.VisualBasicValue(Of String)(""))

    <RequiredArgument>
    <Category("Input")>
    <Description("Height of the list prompt.")>
    Public Property Height As InArgument(Of Integer) = New InArgument(Of Integer)(New Microsoft.VisualBasic.Activities.VisualBasicValue(Of Integer)("300"))

    Protected Overrides Function GetItem(c As NativeActivityContext) As IPromptOption
      ' Both arguments are evaluated in the same run and copied onto a new StringListSetting.
      Return New StringListSetting With {.Value = Me.Value.Get(c), .Height = Me.Height.Get(c)}
    End Function

  End Class

End Namespace
