' Appends the key of the current document reference to the string builder on top of the string
' builder stack, so an enclosing activity must have pushed one. With no current document, nothing
' is appended.
Imports System.Activities
Imports SolbeLia.ObveVik.Activities

Namespace SolbeLia.ObveVik.Api

    Public Class Key
        Inherits ActivityBase

        Protected Overrides Sub Execute(context As System.Activities.NativeActivityContext)
            MyBase.Execute(context)

            Dim stacks As New ResourceStacks(context)

            'Get Inputs
            Dim sb = stacks.StringBuilder

            Dim state = sb.Peek
            Dim source As DocumentReference = GetCurrentDocumentReference(context)
            If source Is Nothing Then Exit Sub


            'Evaluate:

            state.Append(source.Key)

        End Sub

    End Class

End Namespace
