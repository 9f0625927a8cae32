' A validation rule that accepts numeric input down to an inclusive lower bound fixed at
' construction. It rejects null or non-numeric input with an explanatory message.
Imports System.Globalization
Imports System.Windows.Controls

Public Class DoubleMinimumValueValidationRule
  Inherits ValidationRule

  Private _minValue As Double

  Friend Sub New(ByVal minValue As Double)
    Me._minValue = minValue
  End Sub

  Public Overrides Function Validate(ByVal value As Object, ByVal cultureInfo As CultureInfo) As ValidationResult
    If value Is Nothing Then Return New ValidationResult(False, "NULL cannnot be converted to Double.")
    If IsNumeric(value) Then
      ' The bound is inclusive: with a bound of 0, input 0 passes and -0.5 is rejected.
      If CType(value, Double) >= _minValue Then
        Return ValidationResult.ValidResult
      Else
        Return New ValidationResult(False, String.Format("Value should be greater than {0}", _minValue))
      End If
    Else
      Return New ValidationResult(False, String.Format("'{0}' is not a numeric expression.", value))
    End If
  End Function
End Class
