Imports System.IO

''' <summary>
''' Settings of one license file: the ports that the file states, and the options of its
''' activation key, read from "&lt;key&gt;.key" beside the file as name=value lines
''' (ActivateForDays, Offline, RefreshInterval). Without an option the global setting applies.
''' </summary>
Public Class LicenseFileSettings

	Public Property ServerPort As Integer
	Public Property ISVPort As Integer
	Public Property IsOffline As Boolean
	Public Property HasActivateForDays As Boolean
	Public Property ActivateForDays As Integer

	Private _refreshIntervalInMinutes As Integer?
	Public ReadOnly Property RefreshIntervalInMinutes As Integer
		Get
			Return If(_refreshIntervalInMinutes, SettingsHelper.RefreshIntervalInMinutes)
		End Get
	End Property

	Friend Sub ReadOptions(optionsFilePath As String)
		Dim options = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
		If File.Exists(optionsFilePath) Then
			For Each line In File.ReadAllLines(optionsFilePath)
				Dim pair = line.Split({"="c}, 2)
				If pair.Length = 2 Then options(pair(0).Trim()) = pair(1).Trim()
			Next
		End If

		Dim days As Integer
		HasActivateForDays = options.ContainsKey("ActivateForDays") AndAlso Integer.TryParse(options("ActivateForDays"), days)
		ActivateForDays = days
		Dim offline As Boolean
		IsOffline = options.ContainsKey("Offline") AndAlso Boolean.TryParse(options("Offline"), offline) AndAlso offline
		Dim minutes As Integer
		_refreshIntervalInMinutes = If(options.ContainsKey("RefreshInterval") AndAlso Integer.TryParse(options("RefreshInterval"), minutes), minutes, CType(Nothing, Integer?))
	End Sub
End Class
