Imports System.Globalization
Imports System.Windows.Controls


''' <summary>
''' Nothing and non-numeric input are rejected before conversion. The value is rounded before the inclusive
''' comparison: with a maximum of 10, both 10 and "10.4" pass, while "10.6" rounds to 11 and
''' fails.
''' </summary>
Public Class IntegerMaximumValueValidationRule
  Inherits ValidationRule

  Private _maxValue As Integer

  Friend Sub New(ByVal maxValue As Integer)
    Me._maxValue = maxValue
  End Sub


  Public Overrides Function Validate(ByVal value As Object, ByVal cultureInfo As CultureInfo) As ValidationResult
    If value Is Nothing Then
      Return New ValidationResult(False, "NULL cannnot be converted to Integer.")
    End If

    If Not IsNumeric(value) Then
      Return New ValidationResult(False, $"'{value}' is not a numeric expression.")
    End If

    If Math.Round(CDbl(value)) > Me._maxValue Then
      Return New ValidationResult(False, $"Value should be less than {Me._maxValue}")
    End If

    Return ValidationResult.ValidResult
  End Function

End Class
