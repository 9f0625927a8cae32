' Comparison that is true when operand A's text ends with operand B's text. String.EndsWith here
' uses the current culture and is case-sensitive; an empty B always matches.
Imports System.Activities.Statements
Imports System.Activities
Imports System.ComponentModel

Namespace SolbeLia.ObveVik
<Designer("SolbeLia.ObveVik.Activities.ComparisonDesigner, SolbeLia.ObveVik.Activities")>
Public Class [EndsWith]
    Inherits Comparison

    Protected Overrides Function Compare(ByVal valueA As String, ByVal valueB As String) As Boolean
        Return valueA.EndsWith(valueB)
    End Function

    Public Overrides ReadOnly Property OperandBDescription As String
        Get
            Return "Ends with this..."
        End Get
    End Property

End Class
End Namespace
