Imports System.ComponentModel
Imports System.IO

''' <summary>
''' One license file in the license directory as the license manager shows it: its activation
''' key (the file name without extension), its settings, what the file states, and the lock file
''' that a refused activation leaves beside it.
''' </summary>
Public Class LicenseFileWrapper
	Implements INotifyPropertyChanged

	Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

	Private ReadOnly _licenseFile As FileInfo
	Private ReadOnly _settings As New LicenseFileSettings()

	Public Sub New(licenseFile As FileInfo)
		If licenseFile Is Nothing Then Throw New ArgumentNullException(NameOf(licenseFile))
		_licenseFile = licenseFile
	End Sub

	Public ReadOnly Property LicenseFile As FileInfo
		Get
			Return _licenseFile
		End Get
	End Property

	Public ReadOnly Property Key As String
		Get
			Return Path.GetFileNameWithoutExtension(_licenseFile.Name)
		End Get
	End Property

	Public ReadOnly Property ActivationKey As String
		Get
			Return Key
		End Get
	End Property

	Public ReadOnly Property Settings As LicenseFileSettings
		Get
			Return _settings
		End Get
	End Property

	Public Property ServiceVendorName As String
	Public Property HostId As String
	Public Property StartDateTime As Date?
	Public Property EndDateTime As Date?

	Public ReadOnly Property LockFilePath As String
		Get
			Return Path.ChangeExtension(_licenseFile.FullName, ".lock")
		End Get
	End Property

	Public ReadOnly Property HasLockFile As Boolean
		Get
			Return File.Exists(LockFilePath)
		End Get
	End Property

	Protected ReadOnly Property OptionsFilePath As String
		Get
			Return Path.ChangeExtension(_licenseFile.FullName, ".key")
		End Get
	End Property

	''' <summary>
	''' Takes in changes of the file on disk and the appearing or disappearing of its lock file.
	''' </summary>
	Public Sub UpdateDateStamp()
		_licenseFile.Refresh()
		OnPropertyChanged(String.Empty)
	End Sub

	Protected Sub OnPropertyChanged(propertyName As String)
		RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
	End Sub
End Class
