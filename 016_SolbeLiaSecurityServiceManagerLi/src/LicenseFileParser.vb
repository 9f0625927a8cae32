Imports System.Globalization

''' <summary>
''' Reads the lines of an RLM license file:
''' HOST hostname hostid [port] (SERVER is the same line),
''' ISV isvname [binary [options [port]]] or ISV isvname port=port, and
''' LICENSE isv product version exp-date count [start=dd-mmm-yyyy] ...
''' A port that the file does not state reads as 0.
''' </summary>
Public Class LicenseFileParser

	Public Function GetMainPort(contents As String) As Integer
		Return GetPort(GetLine(contents, "HOST", "SERVER"), 3)
	End Function

	Public Function GetISVPort(contents As String) As Integer
		Return GetPort(GetLine(contents, "ISV"), 4)
	End Function

	Public Function GetHostId(contents As String) As String
		Return GetField(GetLine(contents, "HOST", "SERVER"), 2)
	End Function

	Public Function GetISVName(contents As String) As String
		Return GetField(GetLine(contents, "ISV"), 1)
	End Function

	''' <summary>
	''' The expiry date of the first LICENSE line; Nothing for a permanent license.
	''' </summary>
	Public Function GetEndDate(contents As String) As Date?
		Return ParseDate(GetField(GetLine(contents, "LICENSE"), 4))
	End Function

	Public Function GetStartDate(contents As String) As Date?
		Dim start = GetLine(contents, "LICENSE").FirstOrDefault(Function(f) f.StartsWith("start=", StringComparison.OrdinalIgnoreCase))
		Return ParseDate(If(start Is Nothing, Nothing, start.Substring(6)))
	End Function

	''' <summary>
	''' The fields of the first line that starts with one of the keywords; lines ending in a
	''' backslash go on in the next line.
	''' </summary>
	Private Function GetLine(contents As String, ParamArray keywords As String()) As String()
		Dim text = If(contents, String.Empty).Replace("\" & vbCrLf, " ").Replace("\" & vbLf, " ")
		For Each line In text.Split({vbCr(0), vbLf(0)}, StringSplitOptions.RemoveEmptyEntries)
			Dim fields = line.Split({" "c, vbTab(0)}, StringSplitOptions.RemoveEmptyEntries)
			If fields.Length > 0 AndAlso keywords.Contains(fields(0), StringComparer.OrdinalIgnoreCase) Then
				Return fields
			End If
		Next
		Return New String() {}
	End Function

	Private Function GetField(fields As String(), index As Integer) As String
		Return If(fields.Length > index, fields(index), String.Empty)
	End Function

	Private Function GetPort(fields As String(), index As Integer) As Integer
		Dim port = fields.FirstOrDefault(Function(f) f.StartsWith("port=", StringComparison.OrdinalIgnoreCase))
		Dim value = If(port Is Nothing, GetField(fields, index), port.Substring(5))
		Dim result As Integer
		Integer.TryParse(value, result)
		Return result
	End Function

	Private Function ParseDate(value As String) As Date?
		Dim result As Date
		If Date.TryParseExact(value, "d-MMM-yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, result) Then
			Return result
		End If
		Return Nothing
	End Function
End Class
