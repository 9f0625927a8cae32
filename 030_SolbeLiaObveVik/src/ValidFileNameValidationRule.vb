' Checks a bound value as a WPF file name and fails on empty text or on any character that
' Path.GetInvalidFileNameChars lists.
Imports System.Windows.Controls
Imports System.IO
Imports System.Globalization

Public Class ValidFileNameValidationRule
    Inherits ValidationRule

    Public Overrides Function Validate(ByVal value As Object, ByVal cultureInfo As System.Globalization.CultureInfo) As System.Windows.Controls.ValidationResult
        Dim errStr As String = String.Empty
        Dim result As Boolean = True
        Dim name As String = CStr(value)
        ' A Nothing value passes through CStr and is caught by IsNullOrEmpty.
        If String.IsNullOrEmpty(name) OrElse name.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 Then
            result = False
            errStr = "The filename is invalid!"
        End If

        ' A valid name returns an empty error string.
        Return New ValidationResult(result, errStr)
    End Function
End Class
