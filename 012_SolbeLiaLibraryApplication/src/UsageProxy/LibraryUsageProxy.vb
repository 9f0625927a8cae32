' Records application usage into an in-memory XML session document and uploads the saved sessions.
' The Library class holds one shared UsageRecorder. Its BeginSession and EndSession bracket a
' session. The nested ActivateLicenseMode class records fixed-id events through its shared
' methods, and records a timed state through a disposable instance. UsageRecorder needs Initialize
' before EndSession or SendUsageToServer, because both use the log path it stores. BeginSession
' fills the root Session attributes and clears earlier children; EndSession closes open states,
' stamps the end time and writes one XML file per session id.
Imports Microsoft.Win32
Imports System.IO
Imports System.Net
Imports System.Threading.Tasks
Imports System.Reflection
Imports System.Security.Principal
Imports SolbeLia.Library.Application.UsageProxy
Imports SolbeLia.Library.Application.UsageProxy.Library
Imports System.Management

Namespace SolbeLia.Library.Application.UsageProxy
''' <summary>
''' Represents an object used to record usage statistics when using the underlying library.
''' </summary>
Public Class Library
    ''' <summary>
    ''' Created once with the type and shared by every caller, so events from all nested helpers
    ''' land in the same session document.
    ''' </summary>
    Private Shared _usageRecorder As New UsageRecorder

    ''' <summary>
    ''' Accesses the underlying UsageRecorder.
    ''' </summary>
    Public Shared ReadOnly Property UsageRecorder() As UsageRecorder
        Get
            Return _usageRecorder
        End Get
    End Property

    ''' <summary>
    ''' Begins recording of usage statistics.
    ''' </summary>
    Public Shared Sub BeginSession()
        ' Passes only the application id, so the entry point falls back to an assembly name, and
        ' the version and host values are assigned Nothing.
        _usageRecorder.BeginSession("8d09bfbe-deea-4c0c-b8bd-82508a6bdc51")
    End Sub

    ''' <summary>
    ''' Ends recording of usage statistics.
    ''' </summary>
    Public Shared Sub EndSession()
        _usageRecorder.EndSession()
    End Sub

    ''' <summary>
    ''' Each instance opens a State under the shared recorder when constructed and closes it on
    ''' Dispose, so a Using block records begin and end times. Each shared method records one event
    ''' with a fixed id, with or without a message.
    ''' </summary>
    Public Class ActivateLicenseMode
        Implements IDisposable

        Private _state As IDisposable

        Public Sub New()
            ' Nothing leaves the state without a Message attribute, because State skips null or
            ' empty messages.
            _state = _usageRecorder.EnterState("cf54d8cc-13bb-4c7d-9868-87090b4d6aef", Nothing)
        End Sub

        Public Sub New(ByVal message As String)
            _state = _usageRecorder.EnterState("cf54d8cc-13bb-4c7d-9868-87090b4d6aef", message)
        End Sub

        Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
            ' Disposing twice records nothing extra, because State ignores repeated disposal.
            _state.Dispose()
        End Sub

        Public Shared Sub Activate()
            _usageRecorder.RecordEvent("ff303d10-7b00-41d8-be50-a01054a7372d")
        End Sub

        Public Shared Sub Activate(ByVal message As String)
            _usageRecorder.RecordEvent("ff303d10-7b00-41d8-be50-a01054a7372d", message)
        End Sub

        Public Shared Sub Terminate()
            _usageRecorder.RecordEvent("cbdfd0bb-8155-466b-9c92-e74ede16b506")
        End Sub

        Public Shared Sub Terminate(ByVal message As String)
            _usageRecorder.RecordEvent("cbdfd0bb-8155-466b-9c92-e74ede16b506", message)
        End Sub

        Public Shared Sub ActivateUsingInternetConnection()
            _usageRecorder.RecordEvent("8adbe40a-2e27-42b8-a92c-1ddff83c21aa")
        End Sub

        Public Shared Sub ActivateUsingInternetConnection(ByVal message As String)
            _usageRecorder.RecordEvent("8adbe40a-2e27-42b8-a92c-1ddff83c21aa", message)
        End Sub

        Public Shared Sub ActivateWithoutInternetConnection()
            _usageRecorder.RecordEvent("069eb047-cf62-4271-a56c-0460ffbbfb61")
        End Sub

        Public Shared Sub ActivateWithoutInternetConnection(ByVal message As String)
            _usageRecorder.RecordEvent("069eb047-cf62-4271-a56c-0460ffbbfb61", message)
        End Sub

        Public Shared Sub ConnectToNetworkLicenseManager()
            _usageRecorder.RecordEvent("8c55b705-0ded-408a-bed4-b33fedbb6cc0")
        End Sub

        Public Shared Sub ConnectToNetworkLicenseManager(ByVal message As String)
            _usageRecorder.RecordEvent("8c55b705-0ded-408a-bed4-b33fedbb6cc0", message)
        End Sub

        Public Shared Sub ActivateLicense()
            _usageRecorder.RecordEvent("493e41c0-f640-45f9-9aa4-dd96c2f227e8")
        End Sub

        Public Shared Sub ActivateLicense(ByVal message As String)
            _usageRecorder.RecordEvent("493e41c0-f640-45f9-9aa4-dd96c2f227e8", message)
        End Sub

        Public Shared Sub ReleaseLicense()
            _usageRecorder.RecordEvent("3ad74edd-a10f-4025-a9c3-2a7026838651")
        End Sub

        Public Shared Sub ReleaseLicense(ByVal message As String)
            _usageRecorder.RecordEvent("3ad74edd-a10f-4025-a9c3-2a7026838651", message)
        End Sub

        Public Shared Sub BorrowLicense()
            _usageRecorder.RecordEvent("a6822246-58c4-483d-8d32-3cea46c6ca9e")
        End Sub

        Public Shared Sub BorrowLicense(ByVal message As String)
            _usageRecorder.RecordEvent("a6822246-58c4-483d-8d32-3cea46c6ca9e", message)
        End Sub

        Public Shared Sub ReturnLicense()
            _usageRecorder.RecordEvent("a9623c89-2577-4dcf-99c4-6171fe618b46")
        End Sub

        Public Shared Sub ReturnLicense(ByVal message As String)
            _usageRecorder.RecordEvent("a9623c89-2577-4dcf-99c4-6171fe618b46", message)
        End Sub

        Public Shared Sub OpenLicenseDirectory()
            _usageRecorder.RecordEvent("02092edc-5537-44f1-9635-d7e036c95032")
        End Sub

        Public Shared Sub OpenLicenseDirectory(ByVal message As String)
            _usageRecorder.RecordEvent("02092edc-5537-44f1-9635-d7e036c95032", message)
        End Sub

        Public Shared Sub ChangeLicenseFileDirectory()
            _usageRecorder.RecordEvent("7d38a4b1-7e23-40f0-8fa6-a3148502423b")
        End Sub

        Public Shared Sub ChangeLicenseFileDirectory(ByVal message As String)
            _usageRecorder.RecordEvent("7d38a4b1-7e23-40f0-8fa6-a3148502423b", message)
        End Sub

        Public Shared Sub CopyToClipboard()
            _usageRecorder.RecordEvent("1b7c8e6d-c30d-46d0-9272-cdc7a0908e4b")
        End Sub

        Public Shared Sub CopyToClipboard(ByVal message As String)
            _usageRecorder.RecordEvent("1b7c8e6d-c30d-46d0-9272-cdc7a0908e4b", message)
        End Sub

    End Class

End Class
End Namespace

#If LIBRARY_APPLICATION_USAGE_RECORDER Then
Namespace SolbeLia.Library.Application
Public Class UsageRecorder
    ''' <summary>
    ''' Path under HKEY_CURRENT_USER that holds the automatic-send setting.
    ''' </summary>
    Private Const _registryKey As String = "Software\SolbeLia\UsageRecorder"
    Private Const _userIdKeyName As String = "UserId"
    Private Const _sendAutomaticallyKeyName As String = "SendAutomatically"
    Private Shared ReadOnly UnixEpoch As DateTime = New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)

    Private _serverUri As Uri
    Private _logPath As String
    Private ReadOnly _sendUrl As Uri
    Private ReadOnly _document As XDocument
    Private ReadOnly _rootElement As XElement
    Private _sessionId As Guid
    ''' <summary>
    ''' States entered and not yet disposed; EndSession closes whatever remains here.
    ''' </summary>
    Private ReadOnly _states As List(Of State)

    Public Property SendAutomatically As Boolean
        Get
            Dim regKey As RegistryKey = Nothing
            Try
                ' A missing key means the setting was never stored, and it reads as False.
                regKey = Registry.CurrentUser.OpenSubKey(_registryKey, True)
                If regKey Is Nothing Then
                    Return False
                End If
                ' A key that exists without the value defaults to 1 and reads as True; any stored
                ' value other than 1 reads as False.
                Return CInt(regKey.GetValue(_sendAutomaticallyKeyName, 1)) = 1
            Finally
                If regKey IsNot Nothing Then
                    regKey.Close()
                End If
            End Try
        End Get
        Set(value As Boolean)
            Dim regKey As RegistryKey = Nothing
            Try
                regKey = Registry.CurrentUser.OpenSubKey(_registryKey, True)
                If regKey Is Nothing Then
                    ' Creates the key on first write so that the value can be stored.
                    regKey = Registry.CurrentUser.CreateSubKey(_registryKey)
                End If
                ' Stored as a DWORD 1 or 0 so that the getter's integer comparison matches.
                regKey.SetValue(_sendAutomaticallyKeyName, IIf(value, 1, 0), RegistryValueKind.DWord)
            Finally
                If regKey IsNot Nothing Then
                    regKey.Close()
                End If
            End Try
        End Set
    End Property

    Private Shared Function GetCurrentUnixTimestampMilliseconds() As Long
        ' Milliseconds since the Unix epoch in UTC; CLng rounds to the nearest whole number, so
        ' 1500.6 elapsed milliseconds becomes 1501.
        Return CLng((DateTime.UtcNow - UnixEpoch).TotalMilliseconds)
    End Function

    Public Sub New()
        _states = New List(Of State)

        ' All session attributes are declared up front in a fixed order, so BeginSession only
        ' replaces values; this one element is reused for every session rather than rebuilt.
        _rootElement = <usage:Session
                           Id=<%= String.Empty %>
                           ApplicationId=<%= String.Empty %>
                           ApplicationVersion=<%= String.Empty %>
                           UserId=<%= String.Empty %>
                           MachineId=<%= String.Empty %>
                           OrganizationId=<%= String.Empty %>
                           OsName=<%= String.Empty %>
                           OsVersion=<%= String.Empty %>
                           HostName=<%= String.Empty %>
                           HostVersion=<%= String.Empty %>
                           EntryPointName=<%= String.Empty %>
                           Begin=<%= String.Empty %>
                           xmlns:usage="http://www.usage-schemas.example/Schemas/UsageRecorder.1.0.0.xsd"></usage:Session>

        ' The declaration marks the output as UTF-8 and not standalone; the same document instance
        ' is saved at each EndSession.
        _document = New XDocument(New XDeclaration("1.0", "UTF-8", "no"), Nothing)
        _document.Add(_rootElement)
    End Sub

    Private Shared Function GetUser() As String
        Dim user = WindowsIdentity.GetCurrent().Name
        ' Only a Base64 SHA-1 hash of the account name is stored; ASCII encoding turns any
        ' non-ASCII character into a question mark before hashing.
        Dim userBytes = System.Text.Encoding.ASCII.GetBytes(user)
        Return Convert.ToBase64String(System.Security.Cryptography.SHA1.Create().ComputeHash(userBytes))
    End Function

    Private Shared Function GetOrganization() As String
        Dim machineName As String = Environment.MachineName
        Dim organization As String = WindowsIdentity.GetCurrent().Name
        organization = organization.Substring(0, organization.IndexOf("\"))
        If organization = machineName Then
            organization = "Unknown"
        End If
        Dim organizationBytes = System.Text.Encoding.ASCII.GetBytes(organization)
        Return Convert.ToBase64String(System.Security.Cryptography.SHA1.Create().ComputeHash(organizationBytes))
    End Function

    Private Shared Function GetMachine() As String
        ' Hashed the same way as the user name: the 20-byte digest becomes a 28-character Base64
        ' string.
        Dim machineBytes = System.Text.Encoding.ASCII.GetBytes(Environment.MachineName)
        Return Convert.ToBase64String(System.Security.Cryptography.SHA1.Create().ComputeHash(machineBytes))
    End Function

    ''' <summary>
    ''' Must run before EndSession and SendUsageToServer, which build paths from the stored log
    ''' path; the directory is created when absent so that saving can succeed.
    ''' </summary>
    Public Sub Initialize(ByVal logPath As String, ByVal serverUri As Uri)
        _logPath = logPath
        _serverUri = serverUri
        Dim logDirectory As New DirectoryInfo(logPath)
        If Not logDirectory.Exists Then
            logDirectory.Create()
        End If
    End Sub

    Public Sub BeginSession(ByVal applicationId As String, Optional ByVal entryPointName As String = Nothing, Optional ByVal version As String = Nothing, Optional ByVal hostName As String = Nothing, Optional ByVal hostVersion As String = Nothing)
        ' A fresh id per session also names the file that EndSession writes.
        _sessionId = Guid.NewGuid()

        _rootElement.@Id = _sessionId.ToString
        _rootElement.@ApplicationId = applicationId
        ' Assigning Nothing through the attribute axis removes the attribute, so omitted optional
        ' values are left out of the XML.
        _rootElement.@ApplicationVersion = version
        _rootElement.@UserId = GetUser()
        _rootElement.@MachineId = GetMachine()
        _rootElement.@OrganizationId = GetOrganization()

        ' Either part is Nothing when the WMI query failed, which likewise drops that attribute.
        Dim osInfo = GetOSVersionAndCaption()
        _rootElement.@OsName = osInfo.Key
        _rootElement.@OsVersion = osInfo.Value
        _rootElement.@HostName = hostName
        _rootElement.@HostVersion = hostVersion

        _rootElement.@Begin = GetCurrentUnixTimestampMilliseconds.ToString()

        ' Removes events and states left from an earlier session, so the reused root holds only
        ' this session's records.
        _rootElement.Elements.Remove()
        If entryPointName Is Nothing Then
            ' GetEntryAssembly returns Nothing when no managed entry point started the process, so
            ' the assembly running this code is named instead.
            If Assembly.GetEntryAssembly Is Nothing Then
                entryPointName = Assembly.GetExecutingAssembly.FullName
            Else
                entryPointName = Assembly.GetEntryAssembly.FullName
            End If
        End If
        _rootElement.@EntryPointName = entryPointName
    End Sub

    Public Sub EndSession()
        If _document IsNot Nothing Then
            ' Iterates over a copy, because each State.Dispose removes itself from _states and
            ' changing the list during enumeration would throw.
            For Each recordedState In _states.ToArray()
                recordedState.Dispose()
            Next recordedState
            _states.Clear()
            ' Stamped after the open states are closed, so their End values are taken before the
            ' session's.
            _rootElement.@End = GetCurrentUnixTimestampMilliseconds.ToString()
            ' Each session saves to its own file named after the session id, and SendUsageToServer
            ' later collects these files from the same directory.
            _document.Save($"{_logPath}\{_sessionId}.xml")
        End If
    End Sub

    Public Function EnterState(ByVal id As String, ByVal message As String) As State
        ' The State adds its own element to the root when constructed, so states sit beside events
        ' rather than inside each other.
        Dim newState = New State(Me, _rootElement, id, message)
        _states.Add(newState)
        Return newState
    End Function

    Public Sub RecordEvent(ByVal guid As String)
        ' Events are appended in call order with the current timestamp; the explicit xmlns keeps
        ' them in the same namespace as Session.
        _rootElement.Add(<usage:Event Id=<%= guid %> TimeStamp=<%= GetCurrentUnixTimestampMilliseconds() %> xmlns:usage="http://www.usage-schemas.example/Schemas/UsageRecorder.1.0.0.xsd"></usage:Event>)
    End Sub

    Public Sub RecordEvent(ByVal guid As String, ByVal message As String)
        _rootElement.Add(<usage:Event Id=<%= guid %> TimeStamp=<%= GetCurrentUnixTimestampMilliseconds() %> Message=<%= message %> xmlns:usage="http://www.usage-schemas.example/Schemas/UsageRecorder.1.0.0.xsd"></usage:Event>)
    End Sub

    Public Sub RecordException(ByVal ex As Exception)
        ' The Message attribute takes the exception's message, while the full ToString text,
        ' including the stack trace, becomes the element content.
        _rootElement.Add(<usage:Exception TimeStamp=<%= GetCurrentUnixTimestampMilliseconds() %> ExceptionTypeName=<%= ex.GetType.Name %> Message=<%= ex.Message %> xmlns:usage="http://www.usage-schemas.example/Schemas/UsageRecorder.1.0.0.xsd"><%= ex.ToString() %></usage:Exception>)
    End Sub

    Public Sub RecordException(ByVal ex As Exception, ByVal message As String)
        ' Same as the overload above, except that the caller's message replaces the exception
        ' message.
        _rootElement.Add(<usage:Exception TimeStamp=<%= GetCurrentUnixTimestampMilliseconds() %> ExceptionTypeName=<%= ex.GetType.Name %> Message=<%= message %> xmlns:usage="http://www.usage-schemas.example/Schemas/UsageRecorder.1.0.0.xsd"><%= ex.ToString() %></usage:Exception>)
    End Sub

    Private Shared Function GetOSVersionAndCaption() As KeyValuePair(Of String, String)
        ' Assigning to the function name sets the return value, so a failed query returns a pair
        ' of Nothing values.
        GetOSVersionAndCaption = New KeyValuePair(Of String, String)(Nothing, Nothing)

        Using searcher As New ManagementObjectSearcher("SELECT Caption, Version FROM Win32_OperatingSystem")

        Try
            Using results As ManagementObjectCollection = searcher.Get()
            ' The query normally yields one row; if more arrive, the last one wins.
            For Each managementObject As ManagementBaseObject In results

                ' Both values are trimmed before they become attributes.
                Dim version As String = managementObject("Version").ToString().Trim()
                Dim caption As String = managementObject("Caption").ToString().Trim()

                GetOSVersionAndCaption = New KeyValuePair(Of String, String)(caption, version)
            Next
            End Using
        Catch
            ' We do not care about failures of this scenario.
        End Try
        End Using
    End Function

    ''' <summary>
    ''' A timed span in the session: its element gets Begin and an optional Message at construction
    ''' and End on first disposal. While open, it stays listed in the recorder's open-state list.
    ''' </summary>
    Public Class State
        Implements IDisposable

        Private ReadOnly _recorder As UsageRecorder
        Private ReadOnly _parentElement As XElement
        Private ReadOnly _element As XElement
        ''' <summary>
        ''' Prevents a second End attribute when Dispose is called repeatedly.
        ''' </summary>
        Private disposedValue As Boolean

        Friend Sub New(ByVal parent As UsageRecorder, ByVal parentElement As XElement, ByVal id As String, ByVal message As String)
            _recorder = parent
            _parentElement = parentElement

            _element = <usage:State Id=<%= id %> Begin=<%= GetCurrentUnixTimestampMilliseconds() %> xmlns:usage="http://www.usage-schemas.example/Schemas/UsageRecorder.1.0.0.xsd"/>
            If Not String.IsNullOrEmpty(message) Then
                _element.@Message = message
            End If
            _parentElement.Add(_element)
        End Sub

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not disposedValue Then
                If disposing Then
                    ' Removing itself first keeps EndSession from disposing it again.
                    _recorder._states.Remove(Me)
                    ' dispose managed state (managed objects).
                    _element.Add(New XAttribute("End", UsageRecorder.GetCurrentUnixTimestampMilliseconds()))
                End If
            End If
            ' Set even when called without disposing, so a later Dispose adds no End attribute.
            disposedValue = True
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub


    End Class ' State

    ''' <summary>
    ''' Returns True only when an archive was uploaded and the captured log files were deleted.
    ''' Returns False when there are no top-level files or the upload gives no result. Exceptions
    ''' from zipping or uploading propagate after the temporary archive is removed.
    ''' </summary>
    Public Async Function SendUsageToServer() As Task(Of Boolean)
        Trace.TraceInformation("Starting to send usage data to server...", Me.GetType().Name)
        ' Acquire all files in log directory.
        Dim dir As New DirectoryInfo(_logPath)

        ' Only top-level files are counted here.
        If dir.GetFiles().Length = 0 Then
            Trace.TraceInformation("No log files to send.", Me.GetType().Name)
            Return False
        End If

        ' Create ZIP file.
        Trace.TraceInformation("Creating zip archive...", Me.GetType().Name)
        Dim tempPath As String = Path.GetTempPath()
        ' A random name in the temp folder keeps the archive out of the log directory being zipped
        ' and avoids clashes between runs.
        Dim archiveName As String = $"{tempPath}{Guid.NewGuid()}.zip"
        Try
            ' The file list is captured before zipping, and only these files are deleted after a
            ' successful upload.
            Dim logFiles As FileInfo() = dir.GetFiles()
            System.IO.Compression.ZipFile.CreateFromDirectory(_logPath, archiveName)

            If File.Exists(archiveName) Then
                ' Send file to server.
                If Await UploadFile(archiveName) Then

                    ' Delete the log file.
                    Trace.TraceInformation("Deleting log files", Me.GetType().Name)
                    For Each fileInfo In logFiles
                        fileInfo.Delete()
                    Next fileInfo

                    Return True
                End If
            End If
        Finally
            ' Runs on every path, including a failed upload and exceptions, so the temporary
            ' archive is removed.
            If File.Exists(archiveName) Then
                File.Delete(archiveName)
            End If
        End Try

        Return False
    End Function

    Private Async Function UploadFile(ByVal fileName As String) As Task(Of Boolean)
        Trace.TraceInformation("Sending data to server...", Me.GetType().Name)
        Using client As New System.Net.WebClient()
            ' The relative Uri resolves against the server base: when the base path ends in a
            ' slash, upload is appended to it; otherwise upload replaces the base path's last
            ' segment.
            Dim result As Byte() = Await client.UploadFileTaskAsync(New Uri(_serverUri, "upload"), fileName)
            ' WebClient raises a WebException for HTTP error statuses, so any returned body, even
            ' an empty one, counts as success.
            If result IsNot Nothing Then
                Trace.TraceInformation(System.Text.Encoding.ASCII.GetString(result), Me.GetType().Name)
                Return True
            End If
        End Using

        Return False
    End Function
End Class
End Namespace
#End If
