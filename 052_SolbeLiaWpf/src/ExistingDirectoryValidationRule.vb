' Checks that a bound value names a directory that exists. It gives separate messages for empty or
' non-string input, for a directory that is missing, and for a path that DirectoryInfo rejects.
Imports System
Imports System.Globalization
Imports System.IO
Imports System.Windows.Controls

''' <summary>
''' Validation Rule for directory existence
''' </summary>
Public Class ExistingDirectoryValidationRule
    Inherits ValidationRule

    Public Overrides Function Validate(ByVal value As Object, ByVal cultureInfo As CultureInfo) As ValidationResult
        Dim directory As String = TryCast(value, String)

        If String.IsNullOrEmpty(directory) Then
            Return New ValidationResult(False, "Please enter a valid directory name.")
        End If

        ' Malformed paths make DirectoryInfo throw, and any such exception is reported as an
        ' invalid name instead of being passed on.
        Try
            If New DirectoryInfo(directory).Exists Then
                Return ValidationResult.ValidResult
            End If

            Return New ValidationResult(False, [String].Format("The directory {0} does not exist.", directory))
        Catch ex As Exception
            Return New ValidationResult(False, [String].Format("{0} is not a valid directory name.", directory))
        End Try
    End Function
End Class
