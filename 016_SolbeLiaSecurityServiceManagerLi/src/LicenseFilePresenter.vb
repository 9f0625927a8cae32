Imports System.IO

''' <summary>
''' Reads one license file and its key options, and keeps its lock file.
''' </summary>
Public Class LicenseFilePresenter
	Inherits LicenseFileWrapper

	Public Sub New(licenseFile As FileInfo)
		MyBase.New(licenseFile)
	End Sub

	''' <summary>
	''' Rereads the file; a file that does not exist (yet) leaves the ports at 0.
	''' </summary>
	Public Sub Update()
		LicenseFile.Refresh()
		Dim contents = If(LicenseFile.Exists, File.ReadAllText(LicenseFile.FullName), String.Empty)
		Dim parser = New LicenseFileParser()
		Settings.ServerPort = parser.GetMainPort(contents)
		Settings.ISVPort = parser.GetISVPort(contents)
		Settings.ReadOptions(OptionsFilePath)
		ServiceVendorName = parser.GetISVName(contents)
		HostId = parser.GetHostId(contents)
		StartDateTime = parser.GetStartDate(contents)
		EndDateTime = parser.GetEndDate(contents)
		OnPropertyChanged(String.Empty)
	End Sub

	''' <summary>
	''' Writes the lock file with the reason; while it exists the key is not activated again.
	''' </summary>
	Public Sub CreateLockFile(message As String)
		File.WriteAllText(LockFilePath, message)
		OnPropertyChanged(NameOf(HasLockFile))
	End Sub

	''' <summary>
	''' Deletes the license file, its key options and its lock file.
	''' </summary>
	Public Sub DeleteFiles()
		For Each filePath In {LicenseFile.FullName, OptionsFilePath, LockFilePath}
			If File.Exists(filePath) Then File.Delete(filePath)
		Next
		LicenseFile.Refresh()
	End Sub
End Class
