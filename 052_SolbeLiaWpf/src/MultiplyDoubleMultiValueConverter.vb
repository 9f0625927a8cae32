''' <summary>
''' MultiValueConverter for multiplying multiple operands of double.
''' </summary>
Public Class MultiplyDoubleMultiValueConverter
    Inherits MathematicOperationMultiValueConverter(Of Double)

    Protected Overrides Function DoOperation(ByVal operand1 As Double, ByVal operand2 As Double, ByRef result As Double) As Boolean
        ' Multiplying never fails, so Convert stops early only when an operand won't parse; for
        ' example, operands 2, "3" and 4 give 24.
        result = operand1 * operand2
        Return True
    End Function

    Protected Overrides Function TryConvert(ByVal value As Object, ByRef result As Double) As Boolean
        ' The parse follows the current culture.
        Return Double.TryParse(value.ToString(), result)
    End Function
End Class
