' Uses the base class to map Booleans to the ValueWhenTrue and ValueWhenFalse strings. It
' overrides only the reverse step, which compares text ignoring case under the current culture.
Option Explicit On
Option Strict On

Imports System.Globalization

Public Class BooleanToStringConverter
  Inherits TypedBooleanConverter(Of String)
  Protected Overrides Function DoConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Boolean
    Dim oValue As String = String.Empty
    If value IsNot Nothing = True Then
      oValue = value.ToString
    End If
    ' Non-string input is compared by its ToString text, so with ValueWhenTrue "Yes", the input
    ' "yes" gives True.
    If Me.ValueWhenTrue IsNot Nothing = True AndAlso String.Equals(Me.ValueWhenTrue, oValue, StringComparison.CurrentCultureIgnoreCase) = True Then
      Return True
    Else
      Return False
    End If
  End Function


End Class
