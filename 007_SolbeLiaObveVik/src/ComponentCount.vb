' Appends the Count of the current BOM row to the string builder on top of the stack. It does
' nothing when either the string builder stack or the row stack has no entry.
Imports System.Activities
Imports System.Activities.Statements
Imports System.Linq
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Api
Imports SolbeLia.ObveVik.Activities

Namespace SolbeLia.ObveVik

  Public Class ComponentCount
    Inherits ActivityBase

    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
      MyBase.Execute(context)

      Dim stacks As New ResourceStacks(context)

      Dim stringBuilder = stacks.StringBuilder.Peek
      If stringBuilder IsNot Nothing Then

        Dim bomRow = stacks.BomRow.Peek
        If bomRow IsNot Nothing Then
          ' Count is written in its default string form, with no padding or formatting.
          stringBuilder.Append(bomRow.Count.ToString)
        End If

      End If

    End Sub


  End Class

End Namespace
