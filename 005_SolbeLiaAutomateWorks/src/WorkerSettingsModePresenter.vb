' Lets the user edit worker settings and holds the edits locally until they are applied. Each
' property setter raises PropertyChanged and calls UserMadeChanges, but only when the new value
' differs from the current one. RevertChanges reloads every value from the application's
' WorkerSettings, and ApplyChanges writes them back. ApplyChanges also adds or removes the current
' user's Windows Run entry to match the startup flag. The root directory is stored inside the
' browse command, so a folder picked through that command and a value set through
' WorkerRootDirectoryName are the same value. Both overrides finish by calling the base
' implementation.
Imports System.ComponentModel
Imports Microsoft.Win32
Imports SolbeLia.Library.Application

Partial Public Class WorkerSettingsModePresenter
	Inherits SettingsModePresenter

	''' <summary>
	''' SelectedDirectoryName on this command is the backing store for WorkerRootDirectoryName; it
	''' starts as an empty string.
	''' </summary>
	Private WithEvents _browseForWorkerRootDirectoryCommand As New BrowseForDirectoryCommand(ServiceContainer, String.Empty)
	Private _setWorkerName As String = ""

	Private _doCleanUpOnStart As Boolean
	Private _doCleanUpOnEnd As Boolean
	Private _startSolidWorksAutomatically As Boolean
	Private _startWorkerAutomatically As Boolean
	Private _shutDownSolidWorksAutomatically As Boolean
	Private _launchApplicationOnWindowsStartup As Boolean

	Friend Sub New(mode As SettingsMode)
		MyBase.New(mode)
		AddHandler _browseForWorkerRootDirectoryCommand.Executed, AddressOf _browseForWorkerRootDirectoryCommand_Executed
	End Sub

	Public Property WorkerRootDirectoryName As String
		Get
			Return _browseForWorkerRootDirectoryCommand.SelectedDirectoryName
		End Get
		Set(value As String)
			' Nothing is turned into an empty string so the stored value never holds Nothing;
			' setting Nothing while the directory is already "" raises no event.
			If value Is Nothing Then value = String.Empty
			' String.Equals compares ordinally and case-sensitively, so changing "C:\Work" to
			' "c:\work" counts as a user change.
			If Not String.Equals(_browseForWorkerRootDirectoryCommand.SelectedDirectoryName, value) Then
				_browseForWorkerRootDirectoryCommand.SelectedDirectoryName = value
				OnPropertyChanged(New PropertyChangedEventArgs("WorkerRootDirectoryName"))
				UserMadeChanges()
			End If
		End Set
	End Property

	Public Property WorkerName As String
		Get
			Return _setWorkerName
		End Get
		Set(value As String)
			If value Is Nothing Then value = String.Empty
			If Not String.Equals(_setWorkerName, value) Then
				_setWorkerName = value
				OnPropertyChanged(New PropertyChangedEventArgs("WorkerName"))
				UserMadeChanges()
			End If
		End Set
	End Property

	Public ReadOnly Property BrowseForWorkerRootDirectoryCommand As Interfaces.Application.ICommandPresenter
		Get
			Return _browseForWorkerRootDirectoryCommand
		End Get
	End Property

	''' <summary>
	''' Returns the same field as WorkerName, without a setter.
	''' </summary>
	Public ReadOnly Property SetWorkerName As String
		Get
			Return _setWorkerName
		End Get

	End Property

	''' <summary>
	''' Every Boolean property below follows this pattern: assigning the value it already holds
	''' raises no PropertyChanged and does not call UserMadeChanges.
	''' </summary>
	Public Property DoCleanUpOnStart As Boolean
		Get
			Return _doCleanUpOnStart
		End Get
		Set(ByVal value As Boolean)
			If _doCleanUpOnStart <> value Then
				_doCleanUpOnStart = value
				OnPropertyChanged(New PropertyChangedEventArgs("DoCleanUpOnStart"))
				UserMadeChanges()
			End If
		End Set
	End Property


	Public Property DoCleanUpOnEnd As Boolean
		Get
			Return _doCleanUpOnEnd
		End Get
		Set(ByVal value As Boolean)
			If _doCleanUpOnEnd <> value Then
				_doCleanUpOnEnd = value
				OnPropertyChanged(New PropertyChangedEventArgs("DoCleanUpOnEnd"))
				UserMadeChanges()
			End If
		End Set
	End Property

	Public Property StartSolidWorksAutomatically As Boolean
		Get
			Return _startSolidWorksAutomatically
		End Get
		Set(ByVal value As Boolean)
			If _startSolidWorksAutomatically <> value Then
				_startSolidWorksAutomatically = value
				OnPropertyChanged(New PropertyChangedEventArgs("StartSolidWorksAutomatically"))
				UserMadeChanges()
			End If
		End Set
	End Property

	Public Property StartWorkerAutomatically As Boolean
		Get
			Return _startWorkerAutomatically
		End Get
		Set(ByVal value As Boolean)
			If _startWorkerAutomatically <> value Then
				_startWorkerAutomatically = value
				OnPropertyChanged(New PropertyChangedEventArgs("StartWorkerAutomatically"))
				UserMadeChanges()
			End If
		End Set
	End Property

	Public Property ShutDownSolidWorksAutomatically As Boolean
		Get
			Return _shutDownSolidWorksAutomatically
		End Get
		Set(ByVal value As Boolean)
			If _shutDownSolidWorksAutomatically <> value Then
				_shutDownSolidWorksAutomatically = value
				OnPropertyChanged(New PropertyChangedEventArgs("ShutDownSolidWorksAutomatically"))
				UserMadeChanges()
			End If
		End Set
	End Property

	Public Property LaunchApplicationOnWindowsStartup As Boolean
		Get
			Return _launchApplicationOnWindowsStartup
		End Get
		Set(ByVal value As Boolean)
			If _launchApplicationOnWindowsStartup <> value Then
				_launchApplicationOnWindowsStartup = value
				OnPropertyChanged(New PropertyChangedEventArgs("LaunchApplicationOnWindowsStartup"))
				UserMadeChanges()
			End If
		End Set
	End Property

	Public Overrides Sub RevertChanges()
		Dim settings As WorkerSettings = Me.Mode.Application.Settings
		' The reload goes through the public setters, so each value that differs from the pending
		' edit raises PropertyChanged and UserMadeChanges before MyBase.RevertChanges runs.
		WorkerRootDirectoryName = settings.WorkerRootDirectoryName
		WorkerName = settings.WorkerName
		DoCleanUpOnStart = settings.DoCleanUpOnStart
		DoCleanUpOnEnd = settings.DoCleanUpOnEnd
		StartSolidWorksAutomatically = settings.StartSolidWorksAutomatically
		ShutDownSolidWorksAutomatically = settings.ShutDownSolidWorksAutomatically
		StartWorkerAutomatically = settings.StartWorkerAutomatically
		LaunchApplicationOnWindowsStartup = settings.LaunchApplicationOnWindowsStartup
		MyBase.RevertChanges()
	End Sub

	Public Overrides Sub ApplyChanges()
		Dim settings As WorkerSettings = Me.Mode.Application.Settings

		' The values are assigned to settings before the registry is touched, so these assignments
		' have already happened if the registry step throws.
		settings.WorkerRootDirectoryName = WorkerRootDirectoryName
		settings.WorkerName = WorkerName
		settings.DoCleanUpOnStart = DoCleanUpOnStart
		settings.DoCleanUpOnEnd = DoCleanUpOnEnd
		settings.StartSolidWorksAutomatically = StartSolidWorksAutomatically
		settings.ShutDownSolidWorksAutomatically = ShutDownSolidWorksAutomatically
		settings.StartWorkerAutomatically = StartWorkerAutomatically
		settings.LaunchApplicationOnWindowsStartup = LaunchApplicationOnWindowsStartup


		Const runRegistryKeyLocation As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Run"
		' The Run entry is named after the product name plus " (Worker)". Its data is the full
		' path to WorkerApplication.exe in the application's directory.
		Dim applicationName As String = My.Application.Info.ProductName & " (Worker)"
		Dim applicationLocation As String

		applicationLocation = My.Application.Info.DirectoryPath & "\WorkerApplication.exe"

		' The key is opened for writing (second argument True) under HKEY_CURRENT_USER, so only
		' the current user's startup list is changed.
		Using runKey As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(runRegistryKeyLocation, True)
			Dim runKeyValueNames() As String = runKey.GetValueNames

			If Me.LaunchApplicationOnWindowsStartup Then
				' If an entry with this name already exists, it is kept as is and its path is not
				' rewritten.
				If Not runKeyValueNames.Contains(applicationName) Then
					runKey.SetValue(applicationName, applicationLocation)
				End If
			Else
				' The entry is deleted only when present, because RegistryKey.DeleteValue throws
				' when the named value does not exist.
				If runKeyValueNames.Contains(applicationName) Then
					runKey.DeleteValue(applicationName)
				End If
			End If
		End Using

		' The base ApplyChanges runs only after the registry key has been updated and closed.
		MyBase.ApplyChanges()
	End Sub

End Class
