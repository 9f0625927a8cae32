' Serializable string-to-string dictionary of task variables, copied from another dictionary on
' construction (null gives an empty one) and merged into others by CopyTo.
Imports System.Runtime.Serialization
''' <summary>
''' Type used for task variable dictionary
''' </summary>
<Serializable()>
Public Class TaskVariableDictionary

    Inherits Dictionary(Of String, String)

	Public Sub New(copyFrom As Dictionary(Of String, String))
		If copyFrom Is Nothing Then
			Return
		End If

		For Each key In copyFrom.Keys()
			Me.Add(key, copyFrom(key))
		Next
	End Sub

	Public Sub CopyTo(other As Dictionary(Of String, String))
		For Each key In Me.Keys()
			Dim value = Me(key)
			' Keys already in the target are overwritten; keys only in the target stay.
			If Not other.ContainsKey(key) Then
				other.Add(key, value)
			Else
				other(key) = value
			End If
		Next
	End Sub

	Protected Sub New(ByVal info As SerializationInfo,
					  ByVal context As StreamingContext)
		MyBase.New(info, context)
	End Sub
End Class
