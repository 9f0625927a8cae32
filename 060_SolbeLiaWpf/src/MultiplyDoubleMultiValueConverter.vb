''' <summary>
''' Multiplies all non-null multi-binding values after parsing each one's text as a Double; only a
''' value that cannot be parsed stops the result.
''' </summary>
Public Class MultiplyDoubleMultiValueConverter

    Inherits MathematicOperationMultiValueConverter(Of Double)

    Protected Overrides Function DoOperation(ByVal operand1 As Double, ByVal operand2 As Double, ByRef result As Double) As Boolean
        result = operand1 * operand2
        Return True
    End Function

    Protected Overrides Function TryConvert(ByVal value As Object, ByRef result As Double) As Boolean
        Return Double.TryParse(value.ToString, result)
    End Function

End Class
