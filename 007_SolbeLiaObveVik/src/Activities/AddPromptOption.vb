' Shared base for the prompt-option activities. Subclasses supply GetItem. UpdateList stamps the
' Prompt text onto the item and exposes it through the typed Result output, then defers to
' AddListItemBase.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

  Public MustInherit Class AddPromptOption(Of T As IPromptOption)
    Inherits AddListItemBase(Of IPromptOption)

    <RequiredArgument>
    <Category("Input")>
    <Description("Prompt message to show.")>
    Public Property Prompt As InArgument(Of String)

    <Category("Output")>
    <Description("Returns the created Prompt Option.")>
    Public Property Result As OutArgument(Of T)

    Protected Overrides Sub Validate(metadata As NativeActivityMetadata)
    End Sub

    Protected Overrides Sub CacheMetadata(ByVal metadata As NativeActivityMetadata)
      MyBase.CacheMetadata(metadata)
    End Sub

    Protected Overrides Sub UpdateList(c As NativeActivityContext, list As List(Of IPromptOption), item As IPromptOption)
      ' A Nothing item skips the prompt and Result assignment but is still passed to the base.
      If item IsNot Nothing Then
        item.Prompt = Prompt.Get(c)
        ' Result is OutArgument(Of T) but the item is typed IPromptOption. Going through the
        ' non-generic Argument lets Set accept it as Object, so its runtime type must match T.
        CType(Result, Argument).Set(c, item)
      End If
      MyBase.UpdateList(c, list, item)
    End Sub

  End Class

End Namespace
