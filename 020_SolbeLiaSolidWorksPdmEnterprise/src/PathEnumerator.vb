' Walks the stored _path in two directions. One iterator yields growing folder prefixes from the
' root, and the other yields shrinking parent folders. Both reuse the shared _currentValue and
' _index fields, so two enumerations running interleaved on one instance would disturb each other.
Imports System.IO

Partial Public Class PathEnumerator
	Public Iterator Function GetFilePathParts() As IEnumerable(Of String)
		' Using path segments separator - \ or / depending on OS.
		_currentValue = Nothing
		Do While True
			If _currentValue Is Nothing Then
				_currentValue = _path
				_index = _currentValue.IndexOf(Path.DirectorySeparatorChar)
			End If

			' For "C:\A\B\f.txt", the first separator is at index 2, so the yields are "C:\A" and
			' then "C:\A\B". Neither "C:" nor the full path is yielded.
			_index = _path.IndexOf(Path.DirectorySeparatorChar, _index + 1)
			If _index > 0 Then
				_currentValue = _path.Substring(0, _index)
			Else
				_currentValue = Nothing
				Exit Do
			End If

			Yield _currentValue
		Loop
	End Function


	Public Iterator Function GetParentFolders() As IEnumerable(Of String)
		_currentValue = Nothing
		Do While True
			If _currentValue Is Nothing Then
				_currentValue = _path
			End If

			' For "C:\A\B\f.txt", this yields "C:\A\B", then "C:\A", then "C:". It stops once no
			' separator remains or the only one left is at index 0.
			_index = _currentValue.LastIndexOf(Path.DirectorySeparatorChar)
			If _index > 0 Then
				_currentValue = _currentValue.Substring(0, _index)
			Else
				_currentValue = Nothing
				Exit Do
			End If

			Yield _currentValue
		Loop
	End Function
End Class
