Imports System.Windows.Controls
Imports System.Globalization
Imports System.IO

''' <summary>
''' ValidationRule which uses System.IO to determine
''' if the a string value represents a directory path.
'''
''' This validation does not use any markup hence it does work independent from any control state.
''' </summary>
Public Class ExistingDirectoryValidationRule
	Inherits ValidationRule
	''' <summary>
	''' Check if string value is a valid existing directory
	''' </summary>
	''' <param name="value">ValueType object to check</param>
	''' <returns>A valid result if the string value is a valid existing directory</returns>
	Public Overrides Function Validate(ByVal value As Object, ByVal cultureInfo As CultureInfo) As ValidationResult
		' Non-string values become Nothing here and get the empty-input message.
		Dim directoryName As String = TryCast(value, String)
		If String.IsNullOrEmpty(directoryName) Then
			Return New ValidationResult(False, "Please enter a valid directory name.")
		End If

		Try
			' The constructor throws on malformed paths such as illegal characters; those land in
			' the catch as invalid, not missing.
			Dim dir As New DirectoryInfo(directoryName)
			' False for a path that names a file.
			If dir.Exists Then
				Return ValidationResult.ValidResult
			End If
			Return New ValidationResult(False, String.Format("The directory {0} does not exist.", directoryName))
		Catch ex As Exception
			Return New ValidationResult(False, String.Format("{0} is not a valid directory name.", directoryName))
		End Try
	End Function
End Class
