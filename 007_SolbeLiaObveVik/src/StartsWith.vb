Imports System.Activities.Statements
Imports System.Activities
Imports System.ComponentModel

Namespace SolbeLia.ObveVik
<Designer("SolbeLia.ObveVik.Activities.ComparisonDesigner, SolbeLia.ObveVik.Activities")>
Public Class [StartsWith]
    Inherits Comparison

    Protected Overrides Function Compare(ByVal valueA As String, ByVal valueB As String) As Boolean
        ' Culture-sensitive test. An empty operand B always matches, so the result is true.
        Return valueA.StartsWith(valueB)
    End Function
    Public Overrides ReadOnly Property OperandBDescription As String
        Get
            Return "Starts with this..."
        End Get
    End Property

End Class
End Namespace
