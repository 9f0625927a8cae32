' Workflow activity that creates one name/value entry for a list option and passes it to the
' AddListItemBase list handling. Value is typed Object, so any payload can sit behind the display
' name.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

  <ActivityGroup("User Interaction")>
  Public Class AddListOptionItem
    Inherits AddListItemBase(Of ListOptionItem)

    <RequiredArgument>
    <Category("Input")>
    <Description("Display name of the item in list.")>
    Public Property Name As InArgument(Of String)

    <RequiredArgument>
    <Category("Input")>
    <Description("Value of the item in list.")>
    Public Property Value As InArgument(Of Object)

    ''' <summary>
    ''' Overridden with an empty body, so this activity adds no validation of its own.
    ''' </summary>
    Protected Overrides Sub Validate(metadata As NativeActivityMetadata)
    End Sub

    Protected Overrides Function GetItem(context As NativeActivityContext) As ListOptionItem
      Return New ListOptionItem(Name.Get(context), Value.Get(context))
    End Function

    ''' <summary>
    ''' Adds no behaviour and defers entirely to the AddListItemBase handling of the new entry.
    ''' </summary>
    Protected Overrides Sub UpdateList(c As NativeActivityContext, list As List(Of ListOptionItem), item As ListOptionItem)
      MyBase.UpdateList(c, list, item)
    End Sub

  End Class

End Namespace
