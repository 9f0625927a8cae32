' Sets the condition on top of the condition stack to True and completes at once. With no
' condition on the stack, it just completes.
Imports System.Activities
Imports System.Drawing
Imports SolbeLia.ObveVik
Namespace SolbeLia.ObveVik
<ToolboxBitmap(GetType(System.Activities.Statements.If), "Help_32x32.png")>
Public Class [True]
    Inherits ActivityBase

    Protected Overrides Sub Execute(ByVal context As System.Activities.NativeActivityContext)
        MyBase.Execute(context)
        Dim localResources = New ResourceStacks(context)
        Dim condition = localResources.Condition.Peek()
        If Not condition Is Nothing Then
            condition.Value = True
        End If
        OnCompleted(context, Nothing)
    End Sub

End Class
End Namespace
