' Obsolete activity that only checks that its item argument is not null and then completes; it
' changes nothing on the item itself.
Imports System.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports System.ComponentModel
Imports System.Activities.Expressions
Imports System.Activities.Statements
Imports Microsoft.VisualBasic.Activities

Namespace SolbeLia.ObveVik.Activities

<Obsolete()>
Public Class ClearClassifications
    Inherits ObveVikActivityBase

    <RequiredArgument>
    <Category("Input")>
    <Description("Item whose classifications should be cleared.")>
    Public Property Item As InArgument(Of IItem) = New VisualBasicValue(Of IItem)("Item")

    Protected Overrides Sub Execute(context As NativeActivityContext)
        ' A null item fails the activity instead of completing.
        If Me.Item.Get(context) Is Nothing Then
            Throw New ArgumentException("Item is null.")
        End If
        OnCompleted(context)
    End Sub

End Class
End Namespace
