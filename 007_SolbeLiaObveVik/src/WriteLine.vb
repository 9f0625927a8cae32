' Workflow activity that appends its Value, followed by a line break, to the string builder on top
' of the workflow's resource stacks.
Imports System.Activities
Imports System.ComponentModel
Imports System.Drawing

Imports SolbeLia.ObveVik.Activities

Namespace SolbeLia.ObveVik
<ToolboxBitmap(GetType(WriteLine), "Rename_32x32.png")>
<Designer("SolbeLia.ObveVik.Activities.WriteLineDesigner, SolbeLia.ObveVik.Activities")>
Public NotInheritable Class WriteLine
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
        If builder Is Nothing Then Return
        
        ' AppendLine ends the text with Environment.NewLine, whereas LineFeed always writes a
        ' carriage return and line feed pair.
        builder.AppendLine(Value)
    End Sub
    
End Class
End Namespace
