''' <summary>
''' MultiValueConverter for dividing multiple operands of double.
''' </summary>
Public Class DivideDoubleMultiValueConverter

    Inherits MathematicOperationMultiValueConverter(Of Double)

    Protected Overrides Function DoOperation(ByVal operand1 As Double, ByVal operand2 As Double, ByRef result As Double) As Boolean
        ' A zero divisor returns False, which makes the base Convert return Binding.DoNothing,
        ' while a zero first operand still divides normally.
        If (operand2 = 0) Then
            Return False
        Else
            result = operand1 / operand2
            Return True
        End If
    End Function

    Protected Overrides Function TryConvert(ByVal value As Object, ByRef result As Double) As Boolean
        ' Convert drops Nothing items before calling this, and the parse follows the current
        ' culture.
        Return Double.TryParse(value.ToString(), result)
    End Function
End Class
