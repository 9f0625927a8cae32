' A validation rule that accepts numeric input up to an inclusive upper bound fixed at
' construction. It rejects null or non-numeric input with an explanatory message.
Imports System.Globalization
Imports System.Windows.Controls

Public Class DoubleMaximumValueValidationRule
  Inherits ValidationRule

  Private _maxValue As Double

  Friend Sub New(ByVal maxValue As Double)
    Me._maxValue = maxValue
  End Sub

  Public Overrides Function Validate(ByVal value As Object, ByVal cultureInfo As CultureInfo) As ValidationResult
    If value Is Nothing Then Return New ValidationResult(False, "NULL cannnot be converted to Double.")
    If IsNumeric(value) Then
      ' The bound is inclusive: with a bound of 10, input 10 passes and 10.5 is rejected.
      If CType(value, Double) <= _maxValue Then
        Return ValidationResult.ValidResult
      Else
        Return New ValidationResult(False, String.Format("Value should be less than {0}", _maxValue))
      End If
    Else
      Return New ValidationResult(False, String.Format("'{0}' is not a numeric expression.", value))
    End If
  End Function
End Class
