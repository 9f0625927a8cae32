' WPF validation rule that accepts a value only when it is a string naming a directory that
' currently exists on disk.
Imports System.Globalization
Imports System.IO
Imports System.Windows.Controls

Public Class ExistingDirectoryValidationRule
    Inherits ValidationRule

    Public Overrides Function Validate(ByVal value As Object, ByVal cultureInfo As CultureInfo) As ValidationResult
        ' Non-string values become Nothing here and fail the empty check below.
        Dim s = TryCast(value, String)

        If String.IsNullOrEmpty(s) Then
            Return New ValidationResult(False, "Please enter a valid directory name.")
        End If

        ' Malformed paths make DirectoryInfo throw, and any such exception becomes a failed result
        ' instead of escaping.
        Try
            Dim di As New DirectoryInfo(s)
            If di.Exists Then
                Return ValidationResult.ValidResult
            Else
                Return New ValidationResult(False, $"The directory {s} does not exist.")
            End If
        Catch ex As Exception
            Return New ValidationResult(False, $"{s} is not a valid directory name.")
        End Try
    End Function

End Class
