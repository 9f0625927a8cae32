' Records application usage as an XML session document and later uploads the collected session
' files to a server. Settings live under a registry key in the current user hive, with the local
' machine hive as a fallback. Initialize reads them, resolves the log folder and decides whether
' queued writes are kept or dropped. Each recording call takes its timestamp on the calling thread
' and queues a delegate that writes to a shared XmlWriter over an in-memory stream. The queue is
' drained on the thread that called BeginSession, which must run before any other recording call;
' EndSession writes the session file and SendUsageToServer zips and uploads the folder.
Imports System.IO
Imports System.Threading
Imports System.Xml
Imports System.Collections.Concurrent
Imports System.IO.Compression
Imports System.Reflection
Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports System.Security.Principal

Namespace SolbeLia.Library
Public Class UsageRecorder
    Public Property RegistryKeyName As String = "Software\GarneRia Software\UsageRecorder"
    ''' <summary>
    ''' Written as the session's End attribute when the root element is opened, because the end time
    ''' is not known yet; EndSession swaps it for the real time while copying the buffer to disk.
    ''' </summary>
    Private Const _endMagicWord As String = "$$end$$"

    Private Shared ReadOnly UnixEpoch As DateTime = New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)

    Private Shared Function GetCurrentUnixTimestampMilliseconds() As Long
        ' Milliseconds since 1970-01-01 UTC, converted with CLng, which rounds the fractional
        ' part; 1.5 seconds after the epoch gives 1500.
        Return CLng(((DateTime.UtcNow) - UnixEpoch).TotalMilliseconds)
    End Function

    ''' <summary>
    ''' A read looks in the current user hive first. If the subkey is missing there, or the value is
    ''' null or empty, the same name is read once from the local machine hive, and a miss there
    ''' returns an empty string. A write always goes to the current user hive, creating the key when
    ''' needed.
    ''' </summary>
    Private Property RawSetting(name As String, Optional rootKey As RegistryKey = Nothing) As String
        Get
            Dim reg = rootKey

            If reg Is Nothing Then
                reg = Registry.CurrentUser
            End If

            Try
                reg = reg.OpenSubKey(RegistryKeyName)
                If reg IsNot Nothing Then
                    Dim value = CStr(reg.GetValue(name))
                    ' rootKey being Nothing marks the first, current user pass, so the recursion
                    ' stops after one fallback.
                    If String.IsNullOrEmpty(value) AndAlso rootKey Is Nothing Then
                        Return RawSetting(name, Registry.LocalMachine)
                    Else
                        Return value
                    End If
                ElseIf rootKey Is Nothing Then
                    Return RawSetting(name, Registry.LocalMachine)
                Else
                    Return String.Empty
                End If
            Finally
                ' By this point reg holds the opened subkey, or Nothing, so only the subkey is
                ' closed and the root hive is left alone.
                If reg IsNot Nothing Then
                    reg.Close()
                    reg.Dispose()
                End If
            End Try
        End Get
        Set
            Using key = Registry.CurrentUser.CreateSubKey(RegistryKeyName)
                key.SetValue(name, Value)
                key.Close()
            End Using
        End Set
    End Property

    Public ReadOnly Property IsEnabled As Boolean
        Get
            ' A missing setting means enabled. A present value that Boolean.TryParse cannot read,
            ' such as "yes", yields False, because TryParse writes False on failure.
            Dim value = True
            Dim s = RawSetting("RecordUsageData")
            If Not String.IsNullOrEmpty(s) Then
                Boolean.TryParse(s, value)
            End If
            Return value
        End Get
    End Property

    Public Property LogPath As String
        Get
            Return RawSetting("LogPath")
        End Get
        Set
            RawSetting("LogPath") = Value
        End Set
    End Property

    Public ReadOnly Property ServerUri As Uri
        Get
            Dim s = RawSetting("UsageServerUri")
            ' An empty setting falls back to a built-in default server address.
            If String.IsNullOrEmpty(s) Then
                Return New Uri("http://feedback.garneria.fi")
            Else
                Return New Uri(s)
            End If
        End Get
    End Property

    ''' <summary>
    ''' The account name is reduced to the Base64 form of its SHA-1 hash, so the same name always
    ''' gives the same 28-character string (20 hash bytes). ASCII encoding turns non-ASCII
    ''' characters into '?' before hashing.
    ''' </summary>
    Private Shared Function GetUser() As String
        Dim name = WindowsIdentity.GetCurrent().Name
        Dim input = Text.Encoding.ASCII.GetBytes(name)
        Dim bytes = SHA1.Create().ComputeHash(input)
        Return Convert.ToBase64String(bytes)
    End Function

    Private Shared Function GetOrganization() As String
        Dim domainName = Environment.MachineName
        Dim name = WindowsIdentity.GetCurrent().Name
        ' A name without a domain part counts as a local account.
        Dim separator = name.IndexOf("\")
        name = If(separator < 0, domainName, name.Substring(0, separator))
        If name = domainName Then
            name = "Unknown"
        End If

        Dim input = Text.Encoding.ASCII.GetBytes(name)
        Dim bytes = SHA1.Create().ComputeHash(input)
        Return Convert.ToBase64String(bytes)
    End Function

    Private Shared Function GetMachine() As String
        Dim name = Environment.MachineName
        Dim input = Text.Encoding.ASCII.GetBytes(name)
        Dim bytes = SHA1.Create().ComputeHash(input)
        Return Convert.ToBase64String(bytes)
    End Function

    ''' <summary>
    ''' When no LogPath is stored, the folder is built under roaming application data from the
    ''' assembly's company and product names. It is saved back to the registry so later reads,
    ''' including SendUsageToServer, use the same folder.
    ''' </summary>
    Public Sub Initialize(registryKey As String, info As ApplicationServices.AssemblyInfo)
        RegistryKeyName = registryKey
        Dim path = LogPath
        If String.IsNullOrEmpty(path) Then
            path = $"{Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData, Environment.SpecialFolderOption.Create)}\{info.CompanyName}\{info.ProductName}\UsageData"
            LogPath = path
        End If

        ' This is decided once per Initialize. When disabled, every queued write is dropped,
        ' _writer is never created and no session file is produced. Until Initialize runs, nothing
        ' is recorded.
        If IsEnabled Then
            _enqueueTask = AddressOf _ops.Enqueue
        Else
            _enqueueTask = Sub(a)
                           End Sub
        End If

        ' The folder is created even when recording is disabled.
        Dim pathInfo As New DirectoryInfo(path)
        If Not pathInfo.Exists Then
            pathInfo.Create()
        End If

    End Sub

    ''' <summary>
    ''' Optional progress callback used by the upload path; WriteLogEntry does nothing while it is
    ''' unset.
    ''' </summary>
    Public Property WriteToLog As LoggingDelegate

    Protected Sub WriteLogEntry(message As String)
        If WriteToLog IsNot Nothing Then
            WriteToLog.Invoke(message)
        End If
    End Sub

    Private Const _ns As String = "http://www.solbelia.com/Schemas/UsageRecorder.1.0.0.xsd"
    ''' <summary>
    ''' Starts as a no-op, so recording calls made before Initialize are discarded.
    ''' </summary>
    Private _enqueueTask As Action(Of Action) = Sub(a)
                                                End Sub
    Private _mainThread As Thread
    Private _sessionId As Guid
    Private ReadOnly _ops As New ConcurrentQueue(Of Action)
    Private _stream As MemoryStream
    Private _writer As XmlWriter

    ''' <summary>
    ''' Runs the queued writers on the calling thread until the queue is empty, so delegates queued
    ''' by other threads during the loop also run here.
    ''' </summary>
    Private Sub Flush()
        While _ops.Count > 0
            Dim task As Action = Nothing
            If _ops.TryDequeue(task) Then
                task()
            End If
        End While
    End Sub

    Public Sub BeginSession(applicationId As String, Optional entryPointName As String = Nothing, Optional version As String = Nothing, Optional hostName As String = Nothing, Optional hostVersion As String = Nothing)
        ' Only record calls made from this thread flush at once; calls from other threads only
        ' queue their writes.
        _mainThread = Thread.CurrentThread
        _sessionId = Guid.NewGuid()
        ' The time is taken now, not when the queued delegate eventually runs.
        Dim beginTime = GetCurrentUnixTimestampMilliseconds().ToString()
        _enqueueTask(
            Sub()
                Dim settings As New XmlWriterSettings With {
                    .Indent = True,
                    .IndentChars = "  ",
                    .NewLineChars = vbCrLf,
                    .NewLineOnAttributes = False
                }

                ' The whole session is buffered in memory until EndSession copies it to a file.
                _stream = New MemoryStream

                _writer = XmlWriter.Create(_stream, settings)

                _writer.WriteStartDocument(False)
                ' The root element stays open, and events, states and exceptions nest inside it
                ' until EndSession's WriteEndElement.
                _writer.WriteStartElement("u", "Session", _ns)
                _writer.WriteAttributeString("Id", _sessionId.ToString())
                _writer.WriteAttributeString("ApplicationId", applicationId)
                _writer.WriteAttributeString("ApplicationVersion", version)
                _writer.WriteAttributeString("UserId", GetUser())
                _writer.WriteAttributeString("MachineId", GetMachine())
                _writer.WriteAttributeString("OrganizationId", GetOrganization())
                Dim osKv = GetOSVersionAndCaption()
                _writer.WriteAttributeString("OsName", osKv.Key)
                _writer.WriteAttributeString("OsVersion", osKv.Value)
                _writer.WriteAttributeString("HostName", hostName)
                _writer.WriteAttributeString("HostVersion", hostVersion)
                _writer.WriteAttributeString("Begin", beginTime)
                _writer.WriteAttributeString("End", _endMagicWord)

                ' Without a given name, the entry assembly is used, or this library's assembly
                ' when there is no entry assembly.
                If entryPointName Is Nothing Then
                    If Assembly.GetEntryAssembly() Is Nothing Then
                        entryPointName = Assembly.GetExecutingAssembly().FullName
                    Else
                        entryPointName = Assembly.GetEntryAssembly().FullName
                    End If
                End If

                _writer.WriteAttributeString("EntryPointName", entryPointName)
            End Sub)
    End Sub

    Public Sub EndSession()
        Dim endTime = GetCurrentUnixTimestampMilliseconds().ToString()
        ' The list is copied first because each State.Dispose removes itself from _states. This
        ' queues every open state's element ahead of the session-closing delegate below.
        For Each openState In _states.ToArray
            openState.Dispose()
        Next
        _states.Clear()

        _enqueueTask(
            Sub()
                ' Closes the root element and flushes the writer so all XML is in _stream before
                ' it is rewound.
                _writer.WriteEndElement()
                _writer.Flush()

                _stream.Seek(0, SeekOrigin.Begin)
                ' FileMode.CreateNew throws if a file with this session id already exists in the
                ' log folder.
                Using logFile = New FileStream(IO.Path.Combine(LogPath, $"{_sessionId}.log.xml"), FileMode.CreateNew)
                    Using sw = New StreamWriter(logFile)
                        Using sr = New StreamReader(_stream)
                            ' Lines are copied until the first one containing the placeholder,
                            ' which is the root start line because NewLineOnAttributes is False.
                            ' That line is rewritten with the end time, and the rest is copied in
                            ' one block.
                            Do
                                Dim line = sr.ReadLine()
                                If line Is Nothing Then
                                    Exit Do
                                ElseIf line.Contains(_endMagicWord) Then
                                    line = line.Replace(_endMagicWord, endTime)
                                    sw.WriteLine(line)
                                    sw.Write(sr.ReadToEnd())
                                    Exit Do
                                Else
                                    sw.Write(line)
                                End If
                            Loop
                        End Using
                    End Using
                End Using

                ' The next BeginSession creates a fresh stream and writer.
                _writer = Nothing
                _stream.Dispose()
                _stream = Nothing
            End Sub)

        ' Runs every pending write, including the closing delegate, on this thread whichever
        ' thread calls EndSession.
        Flush()
    End Sub

    Private ReadOnly _states As New List(Of State)
    ''' <summary>
    ''' The state takes its start time now. Its element is written only when it is disposed, by the
    ''' caller or by EndSession.
    ''' </summary>
    Public Function EnterState(id As String, message As String) As State
        Dim newState = New State(Me, id, message)
        _states.Add(newState)
        Return newState
    End Function

    Public Overloads Sub RecordEvent(guid As String)
        Dim timeStamp = GetCurrentUnixTimestampMilliseconds().ToString()
        _enqueueTask(
            Sub()
                _writer.WriteStartElement("u", "Event", _ns)
                _writer.WriteAttributeString("Id", guid)
                _writer.WriteAttributeString("TimeStamp", timeStamp)
                _writer.WriteEndElement()
            End Sub)
        ' Only on the BeginSession thread is the queue drained at once; otherwise the write waits
        ' for the next flush from that thread.
        If Thread.CurrentThread Is _mainThread Then
            Flush()
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other overloads, this one leaves its write queued until the next flush.
    ''' </summary>
    Public Overloads Sub RecordEvent(guid As String, message As String)
        Dim timeStamp = GetCurrentUnixTimestampMilliseconds().ToString()
        _enqueueTask(
            Sub()
                _writer.WriteStartElement("u", "Event", _ns)
                _writer.WriteAttributeString("Id", guid)
                _writer.WriteAttributeString("TimeStamp", timeStamp)
                _writer.WriteAttributeString("Message", message)
                _writer.WriteEndElement()
            End Sub)
    End Sub

    Public Overloads Sub RecordEvent(guid As String, message As String, content As String)
        Dim timeStamp = GetCurrentUnixTimestampMilliseconds().ToString()
        _enqueueTask(
            Sub()
                _writer.WriteStartElement("u", "Event", _ns)
                _writer.WriteAttributeString("Id", guid)
                _writer.WriteAttributeString("TimeStamp", timeStamp)
                _writer.WriteAttributeString("Message", message)
                ' Content becomes the element's text, which XmlWriter escapes.
                _writer.WriteString(content)
                _writer.WriteEndElement()
            End Sub)
        If Thread.CurrentThread Is _mainThread Then
            Flush()
        End If
    End Sub

    Public Overloads Sub RecordException(ex As Exception)
        Dim timeStamp = GetCurrentUnixTimestampMilliseconds().ToString()
        _enqueueTask(
            Sub()
                _writer.WriteStartElement("u", "Exception", _ns)
                _writer.WriteAttributeString("TimeStamp", timeStamp)
                ' Only the short type name is stored; the namespace-qualified details appear in
                ' the ToString text below.
                _writer.WriteAttributeString("ExceptionTypeName", ex.GetType().Name)
                _writer.WriteAttributeString("Message", ex.Message)
                _writer.WriteString(ex.ToString())
                _writer.WriteEndElement()
            End Sub)
        If Thread.CurrentThread Is _mainThread Then
            Flush()
        End If
    End Sub

    Public Overloads Sub RecordException(ex As Exception, message As String)
        Dim timeStamp = GetCurrentUnixTimestampMilliseconds().ToString()
        _enqueueTask(
            Sub()
                _writer.WriteStartElement("u", "Exception", _ns)
                _writer.WriteAttributeString("TimeStamp", timeStamp)
                _writer.WriteAttributeString("ExceptionTypeName", ex.GetType().Name)
                ' The caller's message takes the place of ex.Message.
                _writer.WriteAttributeString("Message", message)
                _writer.WriteString(ex.ToString())
                _writer.WriteEndElement()
            End Sub)
        If Thread.CurrentThread Is _mainThread Then
            Flush()
        End If
    End Sub

    Public Delegate Sub LoggingDelegate(message As String)

    Public Class State
        Implements IDisposable

        ''' <summary>
        ''' Start time in milliseconds since the epoch, paired with the end time taken at disposal.
        ''' </summary>
        Private ReadOnly _begin As Long
        Private ReadOnly _id As String
        Private ReadOnly _message As String
        Private ReadOnly _recorder As UsageRecorder

        Friend Sub New(parent As UsageRecorder, id As String, message As String)
            _recorder = parent
            _id = id
            _message = message
            _begin = GetCurrentUnixTimestampMilliseconds()
        End Sub

        Private disposedValue As Boolean
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' disposedValue makes a second Dispose write nothing and skip the list removal.
            If Not disposedValue Then
                If disposing Then
                    ' Removal keeps EndSession from disposing this state again.
                    _recorder._states.Remove(Me)
                    Dim timeStamp = GetCurrentUnixTimestampMilliseconds().ToString()
                    _recorder._enqueueTask(
                        Sub()
                            _recorder._writer.WriteStartElement("u", "State", _ns)
                            _recorder._writer.WriteAttributeString("Id", _id)
                            _recorder._writer.WriteAttributeString("Message", _message)
                            ' Begin and End are both epoch milliseconds, so Begin 1000 and End
                            ' 1250 mean 250 ms spent in the state.
                            _recorder._writer.WriteAttributeString("Begin", CStr(_begin))
                            _recorder._writer.WriteAttributeString("End", timeStamp)
                            _recorder._writer.WriteEndElement()
                        End Sub)
                End If
            End If
            disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
    End Class

    ''' <summary>
    ''' Returns False when recording is disabled, the folder has no files, no zip was produced or
    ''' the upload returns False. Returns True only after a successful upload and deletion. The
    ''' temporary zip, named by a new Guid in the temp folder, is removed in every case.
    ''' </summary>
    Public Async Function SendUsageToServer() As Task(Of Boolean)
        If Not IsEnabled Then Return False
        WriteLogEntry("Starting to send usage data to server...")

        Dim path = LogPath
        Dim pathInfo As New DirectoryInfo(path)

        If pathInfo.GetFiles().Length = 0 Then
            WriteLogEntry("No log files to send.")
            Return False
        End If

        WriteLogEntry("Creating zip archive...")

        Dim tempFile As String = $"{IO.Path.GetTempPath()}{Guid.NewGuid()}.zip"

        Try
            ' Files listed before zipping are the ones the archive holds.
            Dim sentFiles = pathInfo.GetFiles()
            ' CreateFromDirectory also packs subfolders, but only the top-level files listed above
            ' are deleted afterwards.
            ZipFile.CreateFromDirectory(path, tempFile)

            If File.Exists(tempFile) Then
                If (Await UploadFile(tempFile)) Then
                    WriteLogEntry("Deleting log files")
                    ' Only the archived logs are deleted, and only after UploadFile returns True.
                    ' If the upload throws, the logs stay and only the temporary zip is removed.
                    For Each info In sentFiles
                        info.Delete()
                    Next
                    Return True
                End If
            End If
        Finally
            If File.Exists(tempFile) Then
                File.Delete(tempFile)
            End If
        End Try
        Return False
    End Function

    Private Async Function UploadFile(fileName As String) As Task(Of Boolean)
        WriteLogEntry($"Sending data to server...")

        Using client = New Net.WebClient()
            ' "upload" is resolved against ServerUri, which replaces the last path segment of
            ' ServerUri unless it ends in a slash.
            Dim returnValue = Await client.UploadFileTaskAsync(New Uri(ServerUri, "upload"), fileName)
            If returnValue Is Nothing Then Return False

            ' The server's reply bytes are logged as ASCII text.
            WriteLogEntry(Text.Encoding.ASCII.GetString(returnValue))

            Return True
        End Using
    End Function

    ''' <summary>
    ''' Key holds the OS caption and Value its version. If the WMI query yields several objects, the
    ''' last one wins. Any failure is swallowed, and the default pair with Nothing in both parts is
    ''' returned.
    ''' </summary>
    Private Shared Function GetOSVersionAndCaption() As KeyValuePair(Of String, String)
        Dim kv As New KeyValuePair(Of String, String)
        Using mos As New Management.ManagementObjectSearcher("SELECT Caption, Version FROM Win32_OperatingSystem")
        Try
            Using results = mos.Get()
            For Each managementBaseObject As Management.ManagementBaseObject In results
                Using managementBaseObject
                Dim version = managementBaseObject("Version").ToString().Trim()
                Dim caption = managementBaseObject("Caption").ToString().Trim()

                kv = New KeyValuePair(Of String, String)(caption, version)
                End Using
            Next
            End Using
        Catch
        End Try
        End Using

        Return kv
    End Function
End Class
End Namespace
