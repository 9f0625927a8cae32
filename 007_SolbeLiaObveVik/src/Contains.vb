' Comparison that is true when operand A's text contains operand B's text. String.Contains is
' ordinal and case-sensitive, and an empty B always matches.
Imports System.Activities.Statements
Imports System.Activities
Imports System.Linq
Imports System.ComponentModel

Namespace SolbeLia.ObveVik
<Designer("SolbeLia.ObveVik.Activities.ComparisonDesigner, SolbeLia.ObveVik.Activities")>
Public Class [Contains]
    Inherits Comparison

    Protected Overrides Function Compare(ByVal valueA As String, ByVal valueB As String) As Boolean
        Return valueA.Contains(valueB)
    End Function

    Public Overrides ReadOnly Property OperandBDescription As String
        Get
            Return "Contains this..."
        End Get
    End Property

End Class
End Namespace
