' Comparison that is true when both operand texts are identical under ordinal, case-sensitive
' String.Equals; two empty texts count as equal.
Imports System.Activities.Statements
Imports System.Activities
Imports System.ComponentModel

Namespace SolbeLia.ObveVik
<Designer("SolbeLia.ObveVik.Activities.ComparisonDesigner, SolbeLia.ObveVik.Activities")>
Public Class [Equals]
    Inherits Comparison

    Protected Overrides Function Compare(ByVal valueA As String, ByVal valueB As String) As Boolean
        Return [String].Equals(valueA, valueB)
    End Function

End Class
End Namespace
