' Checks that a bound value converts to an Integer no smaller than the configured minimum.
' Nothing, non-numeric text and values outside the Integer range are each rejected with their own
' message before the comparison is made.
Imports System.Globalization
Imports System.Windows.Controls


Public Class IntegerMinimumValueValidationRule
  Inherits ValidationRule

  Private _minValue As Integer

  Friend Sub New(ByVal minValue As Integer)
    Me._minValue = minValue
  End Sub

  Public Overrides Function Validate(ByVal value As Object, ByVal cultureInfo As CultureInfo) As ValidationResult
    If value Is Nothing Then
      Return New ValidationResult(False, "NULL cannnot be converted to Integer.")
    End If

    If Not IsNumeric(value) Then
      Return New ValidationResult(False, $"'{value}' is not a numeric expression.")
    End If

    Dim intValue As Integer
    Try
      ' CInt rounds to the nearest whole number, with halves going to the even one: with a minimum
      ' of 3, "2.6" becomes 3 and passes, while "2.5" becomes 2 and fails.
      intValue = CInt(value)
    Catch ex As OverflowException
      Return New ValidationResult(False, $"'{value}' is outside the range of Integer.")
    End Try

    If intValue < Me._minValue Then
      Return New ValidationResult(False, $"Value should be greater than {Me._minValue}")
    End If

    Return ValidationResult.ValidResult
  End Function

End Class
