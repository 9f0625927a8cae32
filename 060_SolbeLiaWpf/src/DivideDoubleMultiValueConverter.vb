''' <summary>
''' Divides values left to right for a multi-binding; each value's text is parsed as a Double, and a
''' zero divisor makes the binding do nothing.
''' </summary>
Public Class DivideDoubleMultiValueConverter

    Inherits MathematicOperationMultiValueConverter(Of Double)

    Protected Overrides Function DoOperation(ByVal operand1 As Double, ByVal operand2 As Double, ByRef result As Double) As Boolean
        If operand2 = 0 Then Return False

        result = operand1 / operand2
        Return True
    End Function

    Protected Overrides Function TryConvert(ByVal value As Object, ByRef result As Double) As Boolean
        Return Double.TryParse(value.ToString, result)
    End Function

End Class
