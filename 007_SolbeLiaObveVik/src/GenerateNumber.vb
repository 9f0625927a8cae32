' Workflow activity that appends the next number from a named profile number generator to the
' string builder on top of the workflow's resource stacks.
Imports System.Activities
Imports System.ComponentModel

Imports SolbeLia.ObveVik.Activities

Namespace SolbeLia.ObveVik

<Designer("SolbeLia.ObveVik.Activities.GenerateNumberDesigner, SolbeLia.ObveVik.Activities")>
Public NotInheritable Class GenerateNumber
    Inherits NativeActivity
    
    Private _NumberGeneratorRef As String
    
    Public Sub New()
        ' nop
    End Sub
    
    Public Property NumberGeneratorRef As String
        Get
            Return _NumberGeneratorRef
        End Get
        Set
            _NumberGeneratorRef = Value
        End Set
    End Property
    
    Protected Overrides Sub Execute(context As NativeActivityContext)
        Dim resources As New ResourceStacks(context)
        
        ' If the generator reference, the string builder or the ObveVik instance is missing, the
        ' activity ends silently without writing anything.
        If String.IsNullOrEmpty(NumberGeneratorRef) Then
            Return
        End If
        
        Dim builder = resources.StringBuilder.Peek
        If builder Is Nothing Then Return
        
        Dim cw = resources.ObveVik.Peek
        If cw Is Nothing Then Return
        
        builder.Append(
            cw.GetNextNumber(NumberGeneratorRef)
        )
        
    End Sub
    
End Class
End Namespace
