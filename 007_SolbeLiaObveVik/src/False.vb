' Sets the condition on top of the condition stack to False and completes immediately. With no
' condition on the stack, it only completes.
Imports System.Activities
Imports System.Drawing
Imports SolbeLia.ObveVik
Namespace SolbeLia.ObveVik
<ToolboxBitmap(GetType(System.Activities.Statements.If), "Cancel_32x32.png")>
Public Class [False]
    Inherits ActivityBase

    Protected Overrides Sub Execute(ByVal context As System.Activities.NativeActivityContext)
        MyBase.Execute(context)
        Dim localResources = New ResourceStacks(context)
        Dim condition = localResources.Condition.Peek()
        If Not Condition Is Nothing Then
            condition.Value = False
        End If
        OnCompleted(context, Nothing)
    End Sub


End Class
End Namespace
