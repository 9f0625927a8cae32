' An Equals whose OperandB is preset in the constructor to one StringBuilder activity, so each new
' instance has only OperandA left to fill.
Imports System.Activities.Statements
Imports System.Activities
Imports System.ComponentModel

Imports SolbeLia.ObveVik

Namespace SolbeLia.ObveVik
<Designer("SolbeLia.ObveVik.Activities.IsEmptyDesigner, SolbeLia.ObveVik.Activities")>
Public Class IsEmpty
    Inherits [Equals]

    Private _stringBuilder As StringBuilder = New StringBuilder()

    Public Sub New()
        Me.OperandB.Add(_stringBuilder)
    End Sub

End Class
End Namespace
