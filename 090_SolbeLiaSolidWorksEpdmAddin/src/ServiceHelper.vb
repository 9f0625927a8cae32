' Finds or creates a per-process connection config file and uses it to build duplex WCF channels
' to a workflow service on a given port. Every call path goes through GetConfigPath, which
' extracts the file from the add-in when it is missing. Ping opens a short-lived channel, and
' KeepAlive combines repeated pings with restarting the service executable, whose settings come
' from registry values. The request methods hand a service call and a callback object to
' ServiceRequestHelper. MessageHelper mirrors progress text to both the log and an optional UI
' operation.
Imports System.Configuration
Imports System.IO
Imports System.Text
Imports Microsoft.Win32

Public Class ServiceHelper

    ''' <summary>
    ''' Endpoint configuration name that every channel factory here looks up in the connection
    ''' config file's client section.
    ''' </summary>
    Friend Const ServiceEndpointName As String = "WorkflowActivityService"

    ''' <summary>
    ''' Resolves the config path, creating the file if needed, and opens it as a mapped exe
    ''' configuration instead of the host process's own config.
    ''' </summary>
    Friend Shared Function GetConfiguration(ByVal log As Log, ByVal port As Integer) As Configuration
        Dim configPath As String = GetConfigPath(log, port)
        Dim map As New ExeConfigurationFileMap
        map.ExeConfigFilename = configPath

        Dim configuration As Configuration = ConfigurationManager.OpenMappedExeConfiguration(map, ConfigurationUserLevel.None)
        Return configuration
    End Function

    ''' <summary>
    ''' Returns the default config path after making sure its directory exists. If no file is there
    ''' yet, AddinBase.ExtractAppConfig writes one using the port.
    ''' </summary>
    Private Shared Function GetConfigPath(ByVal log As Log, ByVal port As Integer) As String
        log.AppendLineSeparator()
        log.AppendLine("Reading configuration file path.")
        Dim path As String = GetDefaultConfigurationFilePath()
        Dim configDirectory As String = System.IO.Path.GetDirectoryName(path)

        ' The directory is created before the file check so the extraction step always has a
        ' folder to write into.
        Try
            If Not System.IO.Directory.Exists(configDirectory) Then
                System.IO.Directory.CreateDirectory(configDirectory)
            End If
        Finally
            log.AppendLine("Could not create directory for configuration file: {0}", configDirectory)
        End Try

        log.AppendLine("Reading configuration file from path: {0}", path)

        ' An existing file is reused as is, so the port is only applied when the file is first
        ' extracted.
        If System.IO.File.Exists(path) Then
            log.AppendLine("Config file already exists. Returning existing path.")
        Else
            log.AppendLine("Config file does not exist. Extracting file from assemly.")
            AddinBase.ExtractAppConfig(log, path, port)
        End If
        Return path
    End Function

    ''' <summary>
    ''' Builds a path under the roaming application data folder ending in Connections, then a folder
    ''' named after the process, then connection.config.
    ''' </summary>
    Private Shared Function GetDefaultConfigurationFilePath() As String
        Dim pathBuilder As New StringBuilder
        Dim applicationDataDir As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)

        Dim currentProc As Process = Process.GetCurrentProcess
        Dim processName As String = currentProc.ProcessName
        ' The current process is one of those returned, so the count includes this instance.
        Dim similarProcesses() As Process = Process.GetProcessesByName(processName)
        Dim similarProcessesCount As Integer = 0
        If Not similarProcesses Is Nothing Then
            similarProcessesCount = similarProcesses.Length()
        End If
        ' For example, with two processes of the same name running, "name-2" is used. The chosen
        ' folder therefore depends on how many like-named processes exist at the moment of the
        ' call.
        Dim connectionName As String = String.Format("{0}-{1}", processName, similarProcessesCount)

        pathBuilder.Append(applicationDataDir)
        pathBuilder.Append(Path.DirectorySeparatorChar)
        pathBuilder.Append("GarneRia Software")
        pathBuilder.Append(Path.DirectorySeparatorChar)
        pathBuilder.Append("ObveVik 6")
        pathBuilder.Append(Path.DirectorySeparatorChar)
        pathBuilder.Append("Epdm Addin")
        pathBuilder.Append(Path.DirectorySeparatorChar)
        pathBuilder.Append("Connections")
        pathBuilder.Append(Path.DirectorySeparatorChar)
        pathBuilder.Append(connectionName)
        pathBuilder.Append(Path.DirectorySeparatorChar)
        pathBuilder.Append("connection.config")

        Return pathBuilder.ToString
    End Function

    ''' <summary>
    ''' Writes the whole config file text to the log. Read errors are logged with their message and
    ''' never thrown.
    ''' </summary>
    Private Shared Sub LogConfigContents(ByVal log As Log, ByVal filePath As String)
        Try
            Dim content As String = System.IO.File.ReadAllText(filePath)
            log.AppendLine("Config file contents:")
            log.AppendLine(content)
        Catch ex As Exception
            log.AppendLine("Failed to read config file contents from path: {0}", filePath)
            log.AppendLine(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Wraps Ping so that any exception, including config or connection failures, reports as False.
    ''' </summary>
    Public Shared Function IsPingable(ByVal log As Log, ByVal port As Integer) As Boolean
        Dim result As Boolean = False
        Try
            result = Ping(log, port)
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Opens a fresh duplex channel from the connection config, calls the service's Ping, and
    ''' returns its result. Exceptions from config loading, opening or the call propagate to the
    ''' caller after cleanup.
    ''' </summary>
    Private Shared Function Ping(ByVal log As Log, ByVal port As Integer) As Boolean
        log.AppendLineSeparator()
        log.AppendCallerName("Ping")

        Dim client As ObveVikService.IWorkflowActivityServiceChannel = Nothing
        Dim clientFactory As System.ServiceModel.Configuration.ConfigurationDuplexChannelFactory(Of ObveVikService.IWorkflowActivityServiceChannel) = Nothing

        Dim result As Boolean = False

        Try
            ' Create client
            Dim callback As New CallbackBase(Of CallbackResult)(port)

            ' Each ping re-reads the config path, so a missing file is extracted here as well.
            Dim map As New ExeConfigurationFileMap
            log.AppendLine("Reading configuration file...")

            map.ExeConfigFilename = GetConfigPath(log, port)
            Dim configuration As Configuration = ConfigurationManager.OpenMappedExeConfiguration(map, ConfigurationUserLevel.None)

            ' Passing Nothing as the remote address makes the factory take the endpoint address
            ' from the mapped configuration.
            clientFactory = New System.ServiceModel.Configuration.ConfigurationDuplexChannelFactory(Of ObveVikService.IWorkflowActivityServiceChannel)(callback, ServiceEndpointName, Nothing, configuration)
            client = clientFactory.CreateChannel
            log.AppendLine("Factory state before opening: {0}", clientFactory.State.ToString)
            log.AppendLine("Client state before opening: {0}", client.State.ToString)
            ' Open is called explicitly so the logged states before and after show whether the
            ' connection itself succeeded.
            client.Open()
            log.AppendLine("Factory state after opening: {0}", clientFactory.State.ToString)
            log.AppendLine("Client state after opening: {0}", client.State.ToString)

            ' The result is only set when the remote call returns, so it stays False if anything
            ' before it throws.
            result = client.Ping()
            log.AppendLine("Factory state after ping: {0}", clientFactory.State.ToString)
            log.AppendLine("Client state after ping: {0}", client.State.ToString)
        Finally
            ' Only an opened channel is closed here; any other is aborted. The factory is closed
            ' whether or not the channel opened or the ping succeeded.
            If Not client Is Nothing AndAlso client.State = ServiceModel.CommunicationState.Opened Then
                client.Close()
            ElseIf Not client Is Nothing Then
                client.Abort()
            End If

            If Not clientFactory Is Nothing Then
                clientFactory.Close()
            End If
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Reads a string value from the given key. A null or empty value and any read error both end
    ''' in a PingException. The exception thrown for an empty value is itself caught by the Catch
    ''' below, so the caller receives the exception-while-reading message form.
    ''' </summary>
    Private Shared Function ReadRegistryValue(ByVal subKey As RegistryKey, ByVal valueName As String) As String
        Dim value As String = String.Empty
        Try
            value = CStr(subKey.GetValue(valueName))
            If String.IsNullOrEmpty(value) Then
                Dim msg As New StringBuilder
                msg.AppendLine("Could not restart service.")
                msg.AppendLine(String.Format("Registry value not found: {0}\{1}\{2}", "HKEY_CURRENT_USER", subKey, valueName))
                Throw New PingException(msg.ToString)
            End If
        Catch ex As Exception
            Dim msg As New StringBuilder
            msg.AppendLine("Could not restart service.")
            msg.AppendLine(String.Format("Exception while reading registry value: {0}\{1}\{2}", "HKEY_CURRENT_USER", subKey, valueName))
            msg.AppendLine(ex.Message)
            Throw New PingException(msg.ToString)
        End Try
        Return value
    End Function

    ''' <summary>
    ''' KeepAlive advances the position three times and then sets it to the maximum, four steps in
    ''' all.
    ''' </summary>
    Public Shared Function GetKeepAliveMaxOperationCount() As Integer
        Return 4
    End Function

    ''' <summary>
    ''' Makes sure the service answers on the port. A first ping that succeeds returns at once.
    ''' Otherwise it reads service settings from the registry, may kill and restart the executable,
    ''' then pings every 200 ms until success or the registry timeout. Cancellation is checked
    ''' between steps and surfaces as OperationCanceledException.
    ''' </summary>
    Public Shared Sub KeepAlive(ByVal log As Log, ByVal token As System.Threading.CancellationToken, ByVal o As EpdmAddinUserInterface.RunActionOperation, ByVal port As Integer)
        Dim status As New MessageHelper(log, o)

        log.AppendLineSeparator()
        log.AppendCallerName("KeepAlive")
        token.ThrowIfCancellationRequested()
        status.AppendLine("Connect to service...")
        status.IncrementPosition()
        ' Set to True only when the first ping returns False. A thrown ping leaves it False, and
        ' that is the case that leads to the process restart below.
        Dim needToStart As Boolean = False
        Try
            log.AppendLine("First ping...")
            If Ping(log, port) Then
                log.AppendLine("Ping ok. Return.")
                Return
            Else
                needToStart = True
            End If
        Catch ex As Exception
            log.AppendLine("First Ping exception: {0}", ex.Message)
            log.AppendLine(ex.StackTrace)
            needToStart = False
        End Try
        token.ThrowIfCancellationRequested()
        status.AppendLine("Service not found. Restarting service...")
        status.IncrementPosition()

        log.AppendLine("Pinged: {0}", needToStart)

        ' Opened read-only. All three values are read before any branch, so a missing value fails
        ' even when no restart will follow.
        Dim key As RegistryKey = RegistryHelper.GetRegistryKey("Software\Garneria Software\ObveVik 6\Service", False)

        Dim pathValueName As String = "ServicePath"
        Dim servicePath As String = String.Empty

        Dim timeoutValueName As String = "ServiceStartTimeout"
        Dim timeoutValue As String
        Dim timeout As Integer
        Dim endRunningValueName As String = "EndRunningProcesses"
        Dim endRunning As Boolean = False

        servicePath = RegistryHelper.ReadRegistryValue(key, pathValueName, True)
        ' An unparsable or empty flag leaves endRunning False, so killing processes is opt-in.
        Boolean.TryParse(RegistryHelper.ReadRegistryValue(key, endRunningValueName, True), endRunning)

        timeoutValue = RegistryHelper.ReadRegistryValue(key, timeoutValueName, True)
        ' The timeout is in seconds, as the ping loop compares it with elapsed TotalSeconds. A
        ' non-integer value aborts with a PingException.
        If Not Integer.TryParse(timeoutValue, timeout) Then
            Dim msg As New StringBuilder
            msg.AppendLine("Could not restart service.")
            msg.AppendLine(String.Format("Timeout value is not an integer. Value is: {0}", timeoutValue))
            msg.AppendLine(String.Format("Registry path: {0}\{1}\{2}", "HKEY_CURRENT_USER", key, timeoutValueName))
            Throw New PingException(msg.ToString)
        End If
        key.Close()

        ' Restart path, taken when the first ping threw.
        If Not needToStart Then
            token.ThrowIfCancellationRequested()
            If Not System.IO.File.Exists(servicePath) Then
                Dim msg As New StringBuilder
                msg.AppendLine("Could not restart service.")
                msg.AppendLine(String.Format("Service not found: {0}", servicePath))
                Throw New PingException(msg.ToString)
            End If
            token.ThrowIfCancellationRequested()

            ' Kills every process whose name equals the executable file name without extension, in
            ' any session the call can see. Any failure becomes a PingException.
            If endRunning Then
                log.AppendLine("Kill all running processes...")
                Dim name As String = String.Empty
                Try
                    name = Path.GetFileNameWithoutExtension(servicePath)

                    Dim processes() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcesses
                    For Each proc As System.Diagnostics.Process In processes
                        ' The comparison ignores case, so a process named "SERVICE" matches a path
                        ' ending in "service.exe".
                        If String.Equals(proc.ProcessName, name, StringComparison.InvariantCultureIgnoreCase) Then
                            proc.Kill()
                        End If
                    Next
                Catch ex As Exception
                    Dim msg As New StringBuilder
                    msg.AppendLine("Could not restart service.")
                    msg.AppendLine(String.Format("Exception while killing running processes: {0}", name))
                    msg.AppendLine(ex.Message)
                    Throw New PingException(msg.ToString)
                End Try
            End If
            token.ThrowIfCancellationRequested()

            Try
                log.AppendLine("Starting process: {0}", servicePath)
                ' The working directory is set to the executable's folder so relative paths inside
                ' the service resolve there. A null process, which Process.Start can return, is
                ' treated as failure.
                Dim proc As Process = Process.Start(New ProcessStartInfo With {.FileName = servicePath, .WorkingDirectory = Path.GetDirectoryName(servicePath)})
                If proc Is Nothing Then
                    Dim msg As New StringBuilder
                    msg.AppendLine("Could not restart service.")
                    msg.AppendLine(String.Format("Process is null for path: {0}", servicePath))
                    Throw New PingException(msg.ToString)
                End If
            Catch ex As Exception
                Dim msg As New StringBuilder
                msg.AppendLine("Could not restart service.")
                msg.AppendLine(String.Format("Exception while starting process: {0}", servicePath))
                msg.AppendLine(ex.Message)
                Throw New PingException(msg.ToString)
            End Try

            token.ThrowIfCancellationRequested()
            ' Fixed one-second pause before the first loop ping, so the new process has time to
            ' start listening.
            Dim waitAfterProcessStarted As Integer = 1000
            log.AppendLine("Waiting {0} after process start.", waitAfterProcessStarted)
            Threading.Thread.Sleep(waitAfterProcessStarted)
        Else
            ' First ping returned False, so the service answered but was not ready. Only a
            ' one-second wait is done before polling.
            token.ThrowIfCancellationRequested()
            Dim sleep As Integer = 1000
            log.AppendLine("Ping was not ready. Sleeping {0}", sleep)
            Threading.Thread.Sleep(sleep)
        End If

        token.ThrowIfCancellationRequested()
        log.AppendLine("Starting Ping loop...")

        Dim isRunning As Boolean = False
        ' The timeout clock starts after the restart or wait above, not at the first ping.
        Dim startTime As Date = DateTime.Now
        Dim sleepFast As Integer = 200
        Dim pingCount As Integer = 0
        status.AppendLine("Finding service...")
        status.IncrementPosition()
        While Not isRunning
            ' Elapsed time is taken at the start of each iteration, so the check below uses the
            ' time before this iteration's ping.
            Dim timeSinceStartTime As TimeSpan = DateTime.Now - startTime
            Try
                pingCount += 1
                status.AppendLine("Finding service... {0}", timeSinceStartTime.TotalSeconds)
                log.AppendLine("Ping {0}...", pingCount)
                token.ThrowIfCancellationRequested()
                Dim pingResult As Boolean = Ping(log, port)
                log.AppendLine("Result: {0}", pingResult)
                If pingResult Then
                    isRunning = True
                    Exit While
                End If
            Catch ex As Exception
                ' Ping exceptions inside the loop only log their message. The loop keeps polling
                ' until the timeout check throws.
                log.AppendLine("Result: {0}", ex.Message)
            End Try
            ' With a timeout of 30, the first iteration that starts more than 30 seconds after
            ' startTime and whose ping fails throws. Each iteration lasts about 200 ms plus the
            ' ping duration.
            If timeSinceStartTime.TotalSeconds > timeout Then
                Dim msg As New StringBuilder
                msg.AppendLine("Could not restart service.")
                msg.AppendLine(String.Format("Time out exceeded. Timeout value: {0}", timeout))
                msg.AppendLine(String.Format("Service was running when pinging started: {0}", needToStart))
                Throw New PingException(msg.ToString)
            End If
            token.ThrowIfCancellationRequested()
            log.AppendLine("Sleep {0}", sleepFast)
            Threading.Thread.Sleep(sleepFast)
        End While
        ' Reached only after a successful ping, so the operation's progress is shown as complete.
        status.SetMaximumPosition()
    End Sub

    ''' <summary>
    ''' Opens a one-off channel, asks the service to load the profile at the given path, and closes
    ''' it.
    ''' </summary>
    Public Shared Function LoadProfile(ByVal path As String, ByVal log As Log, ByVal port As Integer) As ObveVikService.Profile

        ' Create ObveVik client
        Dim callback As New CallbackBase(Of CallbackResult)(port)

        Dim map As New ExeConfigurationFileMap
        map.ExeConfigFilename = GetConfigPath(log, port)
        Dim configuration As Configuration = ConfigurationManager.OpenMappedExeConfiguration(map, ConfigurationUserLevel.None)

        Dim clientFactory As New System.ServiceModel.Configuration.ConfigurationDuplexChannelFactory(Of ObveVikService.IWorkflowActivityServiceChannel)(callback, ServiceEndpointName, Nothing, configuration)
        Dim client As ObveVikService.IWorkflowActivityServiceChannel = clientFactory.CreateChannel


        Dim profile As ObveVikService.Profile
        ' Close is inside the Try, so a failing close also causes an abort before the exception is
        ' rethrown.
        Try
            client.Open()
            profile = client.LoadProfile(path)
            client.Close()
            clientFactory.Close()
        Catch
            client.Abort()
            clientFactory.Abort()
            Throw
        End Try
        Return profile
    End Function

    ''' <summary>
    ''' Same single-call channel pattern as LoadProfile, returning the service's answer for the task
    ''' id. The operation argument is not used here.
    ''' </summary>
    Public Shared Function AbortActivity(ByVal taskId As Guid, ByVal operation As EpdmAddinUserInterface.RunActionOperation, ByVal log As Log, ByVal port As Integer) As Boolean
        Dim callback As New CallbackBase(Of CallbackResult)(port)

        Dim map As New ExeConfigurationFileMap
        map.ExeConfigFilename = GetConfigPath(log, port)
        Dim configuration As Configuration = ConfigurationManager.OpenMappedExeConfiguration(map, ConfigurationUserLevel.None)

        Dim clientFactory As New System.ServiceModel.Configuration.ConfigurationDuplexChannelFactory(Of ObveVikService.IWorkflowActivityServiceChannel)(callback, ServiceEndpointName, Nothing, configuration)
        Dim client As ObveVikService.IWorkflowActivityServiceChannel = clientFactory.CreateChannel

        Dim result As Boolean
        Try
            client.Open()
            result = client.AbortActivity(taskId)
            client.Close()
            clientFactory.Close()
        Catch
            client.Abort()
            clientFactory.Abort()
            Throw
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Each Enque method packages a service call as a lambda taking profile path, id, data and
    ''' client, plus request settings. Execute runs it with a new callback that carries the log and
    ''' port.
    ''' </summary>
    Public Shared Function EnqueCardButton(ByVal id As String, ByVal data As ObveVikService.CommandData(), ByVal profilePath As String, ByVal operation As EpdmAddinUserInterface.RunActionOperation, ByVal token As System.Threading.CancellationToken, ByVal log As Log, ByVal port As Integer) As CallbackResult
        Return New ServiceRequestHelper(Of CallbackBase(Of CallbackResult), CallbackResult)((Function(path As String, buttonId As String, datas As ObveVikService.CommandData(), client As ObveVikService.IWorkflowActivityService) client.EnqueueCardButton(path, buttonId, datas))) With {
            .Data = data,
            .ProfilePath = profilePath,
            .Id = id,
            .Token = token,
            .Operation = operation,
            .Port = port
        }.Execute(New CallbackBase(Of CallbackResult)(port) With {.Log = log})
    End Function

    Public Shared Function EnqueCommand(ByVal id As String, ByVal data As ObveVikService.CommandData(), ByVal profilePath As String, ByVal operation As EpdmAddinUserInterface.RunActionOperation, ByVal token As System.Threading.CancellationToken, ByVal log As Log, ByVal port As Integer) As CallbackResult
        Return New ServiceRequestHelper(Of CallbackBase(Of CallbackResult), CallbackResult)((Function(path As String, commandId As String, datas As ObveVikService.CommandData(), client As ObveVikService.IWorkflowActivityService) client.EnqueueCommand(path, commandId, datas))) With {
            .Data = data,
            .ProfilePath = profilePath,
            .Id = id,
            .Token = token,
            .Operation = operation,
            .Port = port
        }.Execute(New CallbackBase(Of CallbackResult)(port) With {.Log = log})
    End Function

    ''' <summary>
    ''' Unlike the other Enque methods, the callback here is also constructed with the operation.
    ''' </summary>
    Public Shared Function EnqueHook(ByVal id As String, ByVal data As ObveVikService.CommandData(), ByVal profilePath As String, ByVal operation As EpdmAddinUserInterface.RunActionOperation, ByVal token As System.Threading.CancellationToken, ByVal log As Log, ByVal port As Integer) As CallbackResult
        Return New ServiceRequestHelper(Of CallbackBase(Of CallbackResult), CallbackResult)((Function(path As String, hookId As String, datas As ObveVikService.CommandData(), client As ObveVikService.IWorkflowActivityService) client.EnqueueHook(path, hookId, datas))) With {
            .Data = data,
            .ProfilePath = profilePath,
            .Id = id,
            .Token = token,
            .Operation = operation,
            .Port = port
        }.Execute(New CallbackBase(Of CallbackResult)(operation, port) With {.Log = log})
    End Function

    ''' <summary>
    ''' Uses TaskRunCallback so the result is a TaskRunResult. The lambda passes the outer data and
    ''' taskVariables to EnqueueTaskRun.
    ''' </summary>
    Public Shared Function EnqueTaskRun(ByVal id As String, ByVal data As ObveVikService.CommandData(), ByVal profilePath As String, ByVal taskVariables As Generic.Dictionary(Of String, String), ByVal operation As EpdmAddinUserInterface.RunActionOperation, ByVal token As System.Threading.CancellationToken, ByVal log As Log, ByVal port As Integer) As TaskRunResult
        Return New ServiceRequestHelper(Of TaskRunCallback, TaskRunResult)((Function(path As String, taskId As String, datas As ObveVikService.CommandData(), client As ObveVikService.IWorkflowActivityService) client.EnqueueTaskRun(path, taskId, data, taskVariables))) With {
            .Data = data,
            .ProfilePath = profilePath,
            .Id = id,
            .Token = token,
            .Operation = operation,
            .Port = port
        }.Execute(New TaskRunCallback(port) With {.Log = log})
    End Function

    ''' <summary>
    ''' Uses TaskLaunchCallback and returns a TaskLaunchResult. The lambda passes the outer data
    ''' array to the service.
    ''' </summary>
    Public Shared Function EnqueTaskLaunch(ByVal id As String, ByVal data As ObveVikService.CommandData(), ByVal profilePath As String, ByVal operation As EpdmAddinUserInterface.RunActionOperation, ByVal token As System.Threading.CancellationToken, ByVal log As Log, ByVal port As Integer) As TaskLaunchResult
        Return New ServiceRequestHelper(Of TaskLaunchCallback, TaskLaunchResult)((Function(path As String, taskId As String, datas As ObveVikService.CommandData(), client As ObveVikService.IWorkflowActivityService) client.EnqueueTaskLaunch(path, taskId, data))) With {
            .Data = data,
            .ProfilePath = profilePath,
            .Id = id,
            .Token = token,
            .Operation = operation,
            .Port = port
        }.Execute(New TaskLaunchCallback(port) With {.Log = log})
    End Function

    ''' <summary>
    ''' Sends progress text to the UI operation and the log, either of which may be Nothing.
    ''' </summary>
    Private Class MessageHelper
        Private _log As Log
        Private _op As EpdmAddinUserInterface.RunActionOperation
        Public Sub New(ByVal log As Log, ByVal o As EpdmAddinUserInterface.RunActionOperation)
            _log = log
            _op = o
        End Sub

        ''' <summary>
        ''' The operation only holds the latest message, so each call replaces the previous one,
        ''' while the log keeps every line.
        ''' </summary>
        Public Sub AppendLine(ByVal message As String)
            If Not _op Is Nothing Then
                _op.Message = message
            End If
            If Not _log Is Nothing Then
                _log.AppendLine(message)
            End If
        End Sub

        ''' <summary>
        ''' Formats the text itself for the operation, and passes format and argument to the log for
        ''' it to format.
        ''' </summary>
        Public Sub AppendLine(ByVal messageFormat As String, ByVal param As Object)
            If Not _op Is Nothing Then
                _op.Message = String.Format(messageFormat, param)
            End If
            If Not _log Is Nothing Then
                _log.AppendLine(messageFormat, param)
            End If
        End Sub

        ''' <summary>
        ''' Position never goes past Positions, so extra calls at the maximum do nothing.
        ''' </summary>
        Public Sub IncrementPosition()
            If Not _op Is Nothing AndAlso _op.Position < _op.Positions Then
                _op.Position += 1
            End If
        End Sub

        ''' <summary>
        ''' Jumps straight to the end regardless of how many increments came before.
        ''' </summary>
        Public Sub SetMaximumPosition()
            If Not _op Is Nothing Then
                _op.Position = _op.Positions
            End If
        End Sub

    End Class

End Class
