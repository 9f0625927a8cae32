' Workflow activity that appends a carriage return and line feed pair to the string builder on top
' of the workflow's resource stacks, and does nothing when no builder is present.
Imports System.Activities
Imports System.Drawing

Namespace SolbeLia.ObveVik
<ToolboxBitmap(GetType(LineFeed), "Rename_32x32.png")>
Public NotInheritable Class LineFeed
    Inherits ActivityBase
    
    Public Sub New()
        ' nop
    End Sub
    
    Protected Overrides Sub Execute(context As NativeActivityContext)
        Dim resources As New ResourceStacks(context)
    
        Dim builder = resources.StringBuilder.Peek
        If builder Is Nothing Then Return
        
        builder.Append(ChrW(13S) + ChrW(10S))
    End Sub
    
End Class
End Namespace
