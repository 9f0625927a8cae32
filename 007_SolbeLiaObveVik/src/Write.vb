' Workflow activity that appends its Value text, with no line break, to the string builder on top
' of the workflow's resource stacks.
Imports System.Activities
Imports System.ComponentModel
Imports System.Drawing

Imports SolbeLia.ObveVik.Activities

Namespace SolbeLia.ObveVik
<Designer("SolbeLia.ObveVik.Activities.WriteLineDesigner, SolbeLia.ObveVik.Activities")>
<ToolboxBitmap(GetType(Write), "Rename_32x32.png")>
Public NotInheritable Class Write
    Inherits ActivityBase
    
    Private _Value As String
    
    Public Sub New()
        ' nop
    End Sub
    
    Public Property Value As String
        Get
            Return _Value
        End Get
        Set
            _Value = Value
        End Set
    End Property
    
    Protected Overrides Sub Execute(context As NativeActivityContext)
        Dim resources As New ResourceStacks(context)
    
        Dim builder = resources.StringBuilder.Peek
        ' Without a builder on the stack the activity does nothing; a Nothing Value appends
        ' nothing.
        If builder Is Nothing Then Return
        
        builder.Append(Value)
    End Sub
    
End Class
End Namespace
