' Appends the one-based position of the current BOM row among its parent's children to the string
' builder on top of the stack. A row without a parent adds nothing.
Imports System.Activities
Imports System.Activities.Statements
Imports System.Linq
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.ObveVik.Api
Imports SolbeLia.ObveVik.Activities

Namespace SolbeLia.ObveVik

  Public Class PositionNumber
    Inherits ActivityBase

    Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
      MyBase.Execute(context)

      Dim stacks As New ResourceStacks(context)

      Dim stringBuilder = stacks.StringBuilder.Peek
      If stringBuilder IsNot Nothing Then

        Dim bomRow = stacks.BomRow.Peek
        If bomRow IsNot Nothing Then

          If bomRow.Parent IsNot Nothing Then
            ' IndexOf is zero-based, so the first child gives 0 + 1 = 1 and the third gives 2 + 1
            ' = 3.
            Dim position As Integer = bomRow.Parent.Children.IndexOf(bomRow) + 1
            stringBuilder.Append(position.ToString)
          End If
        End If

      End If

    End Sub

  End Class

End Namespace
