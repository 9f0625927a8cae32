' Manages the license files in a machine-wide license directory by keeping one
' LicenseFilePresenter per file in a dictionary, looked up by the file name without its extension,
' and raising KeyAdded or KeyRemoved when that set changes. Init and UpdateLicenseFilePresenters
' scan the directory for license files. RefreshAll and Activate build activation contexts and run
' one ActivationController per key, which writes the license to a temporary file. Activate then
' checks each file's ports, copies it over the final <key>.LIC and refreshes the presenters.
' Release reverses this for one key, and every path reads and changes the same presenter
' dictionary.
Imports System.IO
Imports System.Net
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Library
Imports SolbeLia.Security.Licenses

Public Class LicenseFilesPresenter
	Private Const ACTIVATION_KEY_SETTINGS_EXTENSION As String = ".key"
	Private Const GENERAL_SETTINGS_FILE As String = "settings.xml"

#Region "Properties"
	''' <summary>
	''' Keep track of file presenters.
	''' Each file presenter commits to one license file in the working directory.
	''' A license file can represent a nested hierarchy of one or many activation keys.
	''' </summary>
	Private _filePresenters As Dictionary(Of String, LicenseFilePresenter)

	Private _listener As IActionControllerStatusListener
	''' <summary>
	''' Each ActivationController created in Activate receives this listener, so it must be set
	''' before Activate or RefreshAll for status to be reported; Release does not pass it on.
	''' </summary>
	Public Property StatusListener As IActionControllerStatusListener
		Get
			Return _listener
		End Get

		Set(value As IActionControllerStatusListener)
			_listener = value
		End Set
	End Property

#End Region

	Private _activationServerUrl As String

	''' <summary>
	''' The URL is kept as given and only gets a trailing slash later, when CreateActivationContext
	''' turns it into the activation server's base address.
	''' </summary>
	Public Sub New(activationUrl As String)
		_filePresenters = New Dictionary(Of String, LicenseFilePresenter)()
		_activationServerUrl = activationUrl
	End Sub

	Public Sub Init()
		Trace.TraceInformation("Initializing '{0}'", Me.GetType().Name)
		UpdateLicenseFilePresenters()
	End Sub

	''' <summary>
	''' Returns one refresh interval per registered presenter, in dictionary order, keeping
	''' duplicates; with no presenters the list is empty.
	''' </summary>
	Public Function GetFileRefreshIntervals() As IEnumerable(Of Integer)
		Dim intervals = New List(Of Integer)()

		Dim presenter As LicenseFilePresenter
		For Each fileKey As String In _filePresenters.Keys
			presenter = _filePresenters.Item(fileKey)

			intervals.Add(presenter.Settings.RefreshIntervalInMinutes)
		Next

		Return intervals
	End Function

	''' <summary>
	''' Parse each file in working directory and update file presenters.
	''' </summary>
	Public Sub UpdateLicenseFilePresenters()
		' The scan only adds or updates presenters; a presenter whose file has disappeared stays
		' registered until RemoveFilePresenter or Release drops it.
		Dim tracer = New TraceCategory()
		Using (tracer)

			Dim workingDir = WorkingDirectory
			Trace.TraceInformation("Working directory '{0}'", workingDir)

			Dim dir = New IO.DirectoryInfo(WorkingDirectory)
			' Creating a missing directory lets a first run finish with no presenters instead of
			' failing in GetFiles.
			If (Not dir.Exists()) Then
				Trace.TraceInformation("Directory does not exists. Creating directory '{0}'...", workingDir)
				dir.Create()
			End If

			Trace.TraceInformation("Processing license files in working directory...")
			Dim licenseFiles = dir.GetFiles("*.lic").Select(Function(f) f)

			Dim fileKey As String
			Dim presenter As LicenseFilePresenter
			For Each licenseFile In licenseFiles
				Trace.TraceInformation("Processing file '{0}'", licenseFile.Name)
				Dim entry = New FileLogEntry(licenseFile)
				Trace.WriteLine(entry)

				' The key is the name without extension, so "ABC.lic" is looked up as "ABC", the
				' same form Activate uses when it looks up an activation key.
				fileKey = IO.Path.GetFileNameWithoutExtension(licenseFile.Name)
				presenter = GetPresenter(fileKey)
				If (presenter Is Nothing) Then
					Trace.TraceInformation("License file has not been read before. Creating new presenter for the file...")
					presenter = New LicenseFilePresenter(licenseFile)
				Else
					Trace.TraceInformation("License file has been read before.")
				End If

				' Update runs on new and existing presenters alike, so a rescan rereads files that
				' changed since the last pass; AddFilePresenter ignores presenters already
				' registered.
				presenter.Update()
				Me.AddFilePresenter(presenter)
			Next

			Trace.TraceInformation("Activation keys updated successfully.")
		End Using
	End Sub

	Private Function ContainsKey(key As String) As Boolean
		Dim q = From e In _filePresenters
				Where e.Key = key

		Return q.Count() > 0
	End Function

	''' <summary>
	''' Returns Nothing rather than throwing for an unknown key, which callers use to decide whether
	''' a new presenter must be created.
	''' </summary>
	Private Function GetPresenter(fileKey As String) As LicenseFilePresenter
		If (_filePresenters.ContainsKey(fileKey)) Then
			Return _filePresenters(fileKey)
		End If

		Return Nothing
	End Function

#Region "File Presenters"
	''' <summary>
	''' Fired when a license file presenter has been added.
	''' </summary>
	Public Event KeyAdded(sender As LicenseFilesPresenter, key As LicenseFilePresenter)
	''' <summary>
	''' Adding is idempotent: a key that is already present is neither replaced nor announced again,
	''' so KeyAdded fires at most once per key.
	''' </summary>
	Private Sub AddFilePresenter(key As LicenseFilePresenter)
		If Not _filePresenters.ContainsKey(key.Key) Then
			_filePresenters.Add(key.Key, key)
			RaiseEvent KeyAdded(Me, key)
		End If
	End Sub

	''' <summary>
	''' Fired when a license file has been released.
	''' </summary>
	Public Event KeyRemoved(sender As LicenseFilesPresenter, key As LicenseFilePresenter)
	''' <summary>
	''' Mirrors AddFilePresenter: KeyRemoved fires only when the key was actually registered.
	''' </summary>
	Public Sub RemoveFilePresenter(key As LicenseFilePresenter)
		If _filePresenters.ContainsKey(key.Key) Then
			_filePresenters.Remove(key.Key)
			RaiseEvent KeyRemoved(Me, key)
		End If
	End Sub

	''' <summary>
	''' Keep track of file presenters.
	''' Each file presenter commits to one license file in the working directory.
	''' A license file can represent a nested hierarchy of one or many activation keys.
	''' </summary>
	Public Property FilePresenters As Dictionary(Of String, LicenseFilePresenter)
		Get
			' Exposes the live dictionary, so outside changes bypass KeyAdded and KeyRemoved; the
			' setter likewise swaps the whole set without raising either event.
			Return _filePresenters
		End Get
		Set(value As Dictionary(Of String, LicenseFilePresenter))
			_filePresenters = value
		End Set
	End Property
#End Region

	''' <summary>
	''' Get location of folder where license file (s) is/are stored.
	''' </summary>
	Public ReadOnly Property WorkingDirectory() As String
		Get
			' The machine-level variable wins when set; otherwise a folder under
			' CommonApplicationData is built and written back at machine level, so later reads and
			' other processes get the same path.
			Dim licenseDirectory = Environment.GetEnvironmentVariable("RLM_LICENSE", EnvironmentVariableTarget.Machine)
			If (String.IsNullOrEmpty(licenseDirectory)) Then
				Dim specialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
				licenseDirectory = String.Format(specialDirectory & "\GarneRia Software\LicenseManager\Licenses")
				Environment.SetEnvironmentVariable("RLM_LICENSE", licenseDirectory, EnvironmentVariableTarget.Machine)
			End If
			Return licenseDirectory
		End Get
	End Property

	''' <summary>
	''' Get location of folder where license file (s) is/are stored.
	''' Add separator to end of working directory.
	''' </summary>
	Private ReadOnly Property WorkingDirectoryWithSeparator() As String
		Get
			' Appends a separator only when missing, so "D:\Lic" and "D:\Lic\" both become
			' "D:\Lic\", letting callers concatenate a file name directly.
			Dim workingDir = WorkingDirectory
			If (Not workingDir.EndsWith(Path.DirectorySeparatorChar)) Then
				workingDir &= Path.DirectorySeparatorChar
			End If

			Return workingDir
		End Get
	End Property
	Private ReadOnly Property TemporaryWorkingDirectoryWithSeparator() As String
		Get
			' With the same normalisation this yields "<working dir>\Temp\", for example "D:\Lic"
			' gives "D:\Lic\Temp\".
			Dim workingDir = WorkingDirectory
			If (Not workingDir.EndsWith(Path.DirectorySeparatorChar)) Then
				workingDir &= Path.DirectorySeparatorChar
			End If
			workingDir &= "Temp" & Path.DirectorySeparatorChar
			Return workingDir
		End Get
	End Property

	''' <summary>
	''' Get the host id of the LAS server serving the action controllers.
	''' </summary>
	''' <returns>The host id of the LAS server</returns>
	Public Function GetHostId() As String
		Dim MacHostID As String = String.Empty
		' Initialize runs outside the Try, so its failures reach the caller, while a failure
		' reading HostId leaves the result as String.Empty.
		Using lm As New RepriseImplementation.LicenseManager()

			lm.Initialize(WorkingDirectory, Nothing)

			Try
				MacHostID = DirectCast(lm, SolbeLia.Security.Common.LicenseManagerBase).HostId
			Catch ex As Exception
			End Try
		End Using

		Return MacHostID
	End Function

	Public Function CreateActivationContext(activationKey As String, useTempFileName As Boolean, activateForDays As Integer, serverPort As Integer, isvPort As Integer) As ActivationContext
		' The host id is queried on every call, so building many contexts, as RefreshAll does,
		' initializes a license manager once per key.
		Dim hostId = GetHostId()
		Dim context = New ActivationContext()
		context.ActivationKey = activationKey
		Dim activationServer = New ActivationServerInfo()
		Dim baseUrl = _activationServerUrl
		' The trailing slash lets the relative API paths of ActivationServerInfo be appended to the base URL.
		If (Not baseUrl.EndsWith("/")) Then
			baseUrl &= "/"
		End If
		activationServer.BaseAddress = New Uri(baseUrl)
		activationServer.Username = Encryption.ToSecureString("networklicensemanager.application")
		activationServer.Password = Encryption.ToSecureString("<password>")
		context.ActivationServer = activationServer

		' get the directory + license filename
		Dim workstation = New WorksStationInfo()
		workstation.HostId = hostId
		workstation.Name = My.Computer.Name
		' Temporary mode writes to the system temp folder under a fresh unique name, without a
		' trailing separator, while the normal mode targets "<working dir>\<key>.LIC".
		If (useTempFileName) Then
			Dim licenseDirectory As String = Path.GetTempPath().TrimEnd(Path.DirectorySeparatorChar)
			workstation.LicenseDirectory = licenseDirectory
			workstation.LicenseFileName = GetUniqueTempFileName(licenseDirectory)
		Else
			workstation.LicenseDirectory = WorkingDirectoryWithSeparator
			workstation.LicenseFileName = String.Format("{0}.LIC", activationKey)
		End If

		context.Workstation = workstation

		Dim version = New ProductVersionInfo()
		' The product version reported to the activation server is the running application's own
		' assembly version.
		version.Major = My.Application.Info.Version.Major
		version.Minor = My.Application.Info.Version.Minor
		version.Revision = My.Application.Info.Version.Revision
		version.Build = My.Application.Info.Version.Build
		context.Version = version

		Dim product = New ProductInfo()
		product.Name = ""
		product.Abbreviation = ""
		context.Product = product

		Dim licenseType = New LicenseTypeInfo()
		licenseType.Name = "Floating"
		' This is the global day count; Activate may later raise it from a file's own setting but
		' never lowers it.
		licenseType.ActivateForDays = activateForDays
		context.LicenseType = licenseType

		context.LicenseType.ISVPort = isvPort
		context.LicenseType.ServerPort = serverPort

		Return context
	End Function

	Public Sub RereadISV()
		Try
			' The response is disposed unread; only reaching the server matters, and any failure,
			' including the 15-second timeout, is traced and not rethrown.
			Dim request = WebRequest.Create(My.Settings.ServerAdministrationUrl & "goform/rlmreread_process/")
			request.Method = "GET"
			request.Timeout = 15000
			DirectCast(request, HttpWebRequest).KeepAlive = False
			Using response = request.GetResponse()
			End Using
		Catch ex As Exception
			Trace.WriteLine(ex)
		End Try

	End Sub
	Public Sub RefreshAll(activateForDays As Integer, serverPort As Integer, isvPort As Integer, useFileActivationSettings As Boolean)
		Dim tracer = New TraceCategory()
		Using (tracer)

			Dim activationContexts = New List(Of ActivationContext)()
			Trace.WriteLine("Create activation context for each activation key.")
			Dim fileKey As String
			Dim presenter As LicenseFilePresenter
			For Each fileKey In Me._filePresenters.Keys
				Trace.TraceInformation("Create context for key '{0}'", fileKey)
				presenter = Me._filePresenters(fileKey)
				' Offline files and files with a lock file get no context, so Activate never
				' touches them during a bulk refresh.
				If (presenter.Settings.IsOffline) Then
					Dim message = String.Format("Skipping offline file '{0}'", presenter.LicenseFile.Name)
					Trace.TraceInformation(message)
				ElseIf (presenter.HasLockFile) Then
					Dim message = String.Format("Skipping license file '{0}'. License file has lock file.", presenter.LicenseFile.Name)
					Trace.TraceInformation(message)
				Else
					' Passing True makes each refresh write to a temporary file first, which
					' Activate copies over the final file only after validation.
					Dim context = CreateActivationContext(presenter.Key, True, activateForDays, serverPort, isvPort)
					activationContexts.Add(context)
				End If
			Next

			' useFileActivationSettings is passed through so per-file ActivateForDays can raise
			' the global value for each key.
			Activate(activationContexts, useFileActivationSettings)
		End Using
	End Sub
	''' <summary>
	''' Codes 0 and 4 count as not requiring a lock file; every other failure code leads Activate to
	''' write one.
	''' </summary>
	Private Function IsLockCode(code As Integer) As Boolean
		If (code = 0 Or code = 4) Then
			Return False
		End If

		Return True
	End Function

	Public Sub Activate(contexts As IEnumerable(Of ActivationContext), useFileActivationSettings As Boolean)
		Dim tracer = New TraceCategory()
		Using (tracer)
			Trace.TraceInformation("Activating {0} keys...", contexts.Count())

			' use temp filenames because garneria can crash if the file is modified while locked by the DB
			Dim activationKey1 As String
			Dim licenseTempFiles As Dictionary(Of String, String)
			licenseTempFiles = New Dictionary(Of String, String)()
			' The first pass activates each key into a temporary file and records its path by
			' activation key; an exception here stops the whole call before any final file is
			' replaced.
			For Each context In contexts
				activationKey1 = context.ActivationKey
				Trace.TraceInformation("Activating license key '{0}'...", activationKey1)

				' create a presenter for the license file
				' each file has 1 key in the current implementation (only 1 tier is active on a server)
				Dim licenseFilePath As String = WorkingDirectoryWithSeparator & String.Format("{0}.LIC", activationKey1)
				Trace.TraceInformation("Final license file path: '{0}'", licenseFilePath)
				'Get the default file activation settings.
				Dim presenter = Me.GetPresenter(activationKey1)
				If (presenter Is Nothing) Then
					Trace.TraceInformation("This is a new license key. Creating presenter for the key '{0}'...", activationKey1)
					presenter = New LicenseFilePresenter(New FileInfo(licenseFilePath))
				ElseIf (useFileActivationSettings) Then
					Trace.TraceInformation("File settings override global settings if specified in file options.")
					' Only a larger file value wins: with a global value of 14, a file value of 30
					' makes it 30, while a file value of 7 leaves 14.
					If presenter.Settings.HasActivateForDays Then
						Trace.TraceInformation("File has 'ActivateForDays' option set.")
						Dim fileValue As Integer = presenter.Settings.ActivateForDays
						Trace.TraceInformation("File option value = '{0}", fileValue)
						Trace.TraceInformation("Global setting value = '{0}", context.LicenseType.ActivateForDays)
						If fileValue > context.LicenseType.ActivateForDays Then
							Trace.TraceInformation("File option value is higher than global setting value. File option overrides global value.")
							context.LicenseType.ActivateForDays = fileValue
						Else
							Trace.TraceInformation("File option value is lower than global setting value. File option DOES NOT override global value.")
						End If
					Else
						Trace.TraceInformation("File does not have options overriding global settings.")
					End If
				Else
					Trace.TraceInformation("File settings DO NOT override global settings when specified in file options.")
				End If
				' The presenter is registered before activation so later passes can look it up; a
				' failed activation removes it again.
				Me.AddFilePresenter(presenter)

				If (Not presenter.HasLockFile) Then
					' create controller
					Dim controller = New Licenses.ActivationController()
					controller.StatusListener = StatusListener
					controller.Init(context)
					controller.Settings.LicenseStatusQueryInterval = 1000

					Try
						Trace.TraceInformation("Activating key '{0}' as '{1}'", activationKey1, controller.License.LicenseFile.FullName)
						controller.Activate()
					Catch ex As LicenseActivationFailedException
						' Failed to activate key.
						RemoveFilePresenter(presenter)

						Trace.WriteLine(ex)

						' A lock-code failure leaves a lock file with the server's message, which
						' makes RefreshAll skip this file and this method skip activation on later
						' runs until the lock file is gone.
						If (IsLockCode(ex.Code)) Then
							Trace.TraceInformation("Creating lock file. See lock file for details.")
							presenter.CreateLockFile(ex.Message)
							Throw ex
						Else
							Throw New LicensePresenterException(ex.Message, ex)
						End If
					Catch ex As Exception
						' Failed to activate key.
						Throw New LicensePresenterException(String.Format("Failed to activate key '{0}'", activationKey1), ex)
					End Try

					' rename the temp file to the final filename (ActivationKey.LIC)
					Dim licenseTempFilePath As String = controller.License.LicenseFile.FullName
					' Only keys whose temporary file exists are recorded, so the later passes skip
					' locked keys automatically.
					If (IO.File.Exists(licenseTempFilePath)) Then
						licenseTempFiles.Add(activationKey1, licenseTempFilePath)
					Else
						Throw New LicensePresenterException("License file not found in temporary folder.")
					End If
				Else
					Trace.TraceWarning("The license has a lock file in license directory. See the lock file for details.")
					Dim lockFile As New SolbeLia.Library.FileLogEntry(New FileInfo(presenter.LockFilePath))
					Trace.WriteLine(lockFile)
				End If
			Next

			' validate the license file
			For Each context In contexts
				If (licenseTempFiles.ContainsKey(context.ActivationKey)) Then
					Dim licenseFileTempPath = licenseTempFiles(context.ActivationKey)
					ValidateLicenseFile(licenseFileTempPath, context.LicenseType.ServerPort, context.LicenseType.ISVPort)
				End If
			Next

			' rename the temp file to the final filename (ActivationKey.LIC)
			Dim licenseFilePath1 As String
			' Copying with overwrite replaces the existing "<key>.LIC"; a copy failure is rethrown
			' with only the inner message.
			For Each context In contexts
				Try
					If (licenseTempFiles.ContainsKey(context.ActivationKey)) Then
						Dim licenseTempFile = licenseTempFiles(context.ActivationKey)
						licenseFilePath1 = WorkingDirectoryWithSeparator & String.Format("{0}.LIC", context.ActivationKey)

						Trace.TraceInformation("Copy temporary file from '{0}' to '{1}'", licenseTempFile, licenseFilePath1)
						IO.File.Copy(licenseTempFile, licenseFilePath1, True)
						Dim entry = New FileLogEntry(New FileInfo(licenseFilePath1))
						Trace.WriteLine(entry)
					End If
				Catch ex As Exception
					Throw New LicensePresenterException("Failed to copy license file from temporary folder:" & vbCrLf & ex.Message)
				End Try
			Next

			' update file presenters
			Dim presenter1 As LicenseFilePresenter
			' Every context is refreshed here, including locked ones, so each activation key must
			' already have a presenter registered by the first pass.
			For Each context In contexts
				presenter1 = GetPresenter(context.ActivationKey)
				presenter1.Update()
				AddFilePresenter(presenter1)
			Next

			' cleanup temp license files
			Dim licenseFilePathTemp As String
			' Temporary files are deleted last and deletion errors are ignored, so a leftover
			' temporary file never fails an otherwise finished activation.
			For Each context In contexts
				If (licenseTempFiles.ContainsKey(context.ActivationKey)) Then
					licenseFilePathTemp = licenseTempFiles(context.ActivationKey)
					Trace.TraceInformation("Delete file '{0}'", licenseFilePathTemp)
					Try
						IO.File.Delete(licenseFilePathTemp)
					Catch ex As Exception

					End Try
				End If
			Next
		End Using
	End Sub

	''' <summary>
	''' Get a unique file name based on a Guid.
	''' </summary>
	''' <param name="dir"></param>
	''' <returns>New unique file name</returns>
	Public Shared Function GetUniqueTempFileName(dir As String) As String
		' Names are built from new GUIDs and regenerated while a file of that name exists in dir;
		' only the bare file name, such as "<guid>.LIC", is returned.
		Dim generator As ValueProvider(Of String) = Function() dir & Path.DirectorySeparatorChar & String.Format("{0}.LIC", System.Guid.NewGuid().ToString())

		Dim FileName As String = generator()
		While IO.File.Exists(FileName)
			FileName = generator()
		End While

		Return Path.GetFileName(FileName)
	End Function
	''' <summary>
	''' Both ports parsed from the file must equal the expected ones; a file with ports 2000 and
	''' 2001, checked against 2000 and 2002, throws.
	''' </summary>
	Public Sub ValidateLicenseFile(filePath As String, serverPort As Integer, isvPort As Integer)
		Dim fileParser = New LicenseFileParser()
		Dim licenseFileContents = File.ReadAllText(filePath)
		Dim MAIN_LICENSE_PORT = fileParser.GetMainPort(licenseFileContents)
		Dim ISV_PORT = fileParser.GetISVPort(licenseFileContents)
		If (MAIN_LICENSE_PORT <> serverPort Or ISV_PORT <> isvPort) Then
			Throw New ApplicationException("License file validation failed.")
		End If
	End Sub

	Public Sub Release(context As ActivationContext)
		Dim fileKey = context.ActivationKey
		Dim presenter = Me.GetPresenter(fileKey)
		' Releasing requires a registered presenter, so keys never scanned or activated in this
		' instance are rejected before the server is contacted.
		If (presenter Is Nothing) Then
			Throw New LicensePresenterException("Activation key unknown.")
		End If

		' create controller
		Dim controller = New Licenses.ActivationController()
		controller.Init(context)

		' Files are deleted only after the server release succeeds; on failure the presenter stays
		' registered and no KeyRemoved event fires.
		Try
			controller.Release()
			presenter.DeleteFiles()
		Catch ex As Exception
			Throw New LicensePresenterException(ex.Message, ex)
		End Try

		Me.RemoveFilePresenter(presenter)
	End Sub

End Class
