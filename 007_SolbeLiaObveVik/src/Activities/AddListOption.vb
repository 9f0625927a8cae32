' Workflow activity that builds a list prompt option. GetItem evaluates IsEditable, Items and
' Value, in that order, into a new ListSetting. AddPromptOption then attaches the prompt text and
' publishes the option through Result.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Library.Controls

Namespace SolbeLia.ObveVik.Activities

  <ActivityGroup("User Interaction")>
  Public Class AddListOption
    Inherits AddPromptOption(Of IListOption)

    <RequiredArgument>
    <Category("Input")>
    <Description("Initial value of the list option.")>
    Public Property Value As InArgument(Of ListOptionItem)

    <RequiredArgument>
    <Category("Input")>
    <Description("List items.")>
    Public Property Items As InArgument(Of IEnumerable(Of ListOptionItem))

    <RequiredArgument>
    <Category("Input")>
    <Description("Is editable.")>
    Public Property IsEditable As InArgument(Of Boolean) = New InArgument(Of Boolean)(New Microsoft.VisualBasic.Activities.VisualBasicValue(Of Boolean)("False"))

    Protected Overrides Function GetItem(context As NativeActivityContext) As IPromptOption
      Dim result = New ListSetting With {.IsEditable = Me.IsEditable.Get(context)}
      ' The items are added to the setting's existing Items collection rather than replacing it,
      ' and the enumerable bound to the argument is read at this point.
      result.Items.AddRange(Me.Items.Get(context))
      result.Value = Me.Value.Get(context)
      Return result
    End Function

  End Class

End Namespace
