' Numeric comparison: both texts go through Double.TryParse with the current culture. A failed
' parse on either side gives false, and otherwise the result is A > B. So "abc" against "1" is
' false, and "2" against "10" is false.
Imports System.Activities.Statements
Imports System.Activities
Imports System.ComponentModel

Namespace SolbeLia.ObveVik
<Designer("SolbeLia.ObveVik.Activities.ComparisonDesigner, SolbeLia.ObveVik.Activities")>
Public Class [GreaterThan]
    Inherits Comparison

    Protected Overrides Function Compare(ByVal valueA As String, ByVal valueB As String) As Boolean
        Dim dValueA As Double
        Dim dValueB As Double
        Return Double.TryParse(valueA, dValueA) And Double.TryParse(valueB, dValueB) AndAlso dValueA > dValueB
    End Function

    Public Overrides ReadOnly Property OperandBDescription As String
        Get
            Return "Is greater than..."
        End Get
    End Property

End Class
End Namespace
