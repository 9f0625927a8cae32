' Implements a PDM vault add-in whose behavior is driven by a profile loaded through a local
' service on `ServicePort`. `GetAddInInfo` reads settings, finds the profile connection for the
' vault, and registers menu commands and hook types. Commands and hooks get add-in ids that key
' `_commands` and `_hooks`. `OnCmd` later receives each vault callback, parses its data, and runs
' a list of `RunActionOperation` steps, either inline or inside a progress window on an STA
' thread. Each step forwards the work to the service. Task variables move from the task-launch
' result into an XML task property, and back out again at task run. `GenerateAddIn` compiles a
' subclass that fixes the four abstract properties as constants.
Imports System.CodeDom
Imports System.CodeDom.Compiler
Imports SolbeLia.SolidWorks.EpdmAddin.ObveVikService
Imports EPDM.Interop.epdm
Imports System.IO
Imports System.Text
Imports System.Windows
Imports System.Threading
Imports SolbeLia.SolidWorks.EpdmAddinUserInterface
Imports System.Runtime.CompilerServices

''' <summary>
''' Abstract add-in base class. The vault calls `GetAddInInfo` once at registration and `OnCmd` for
''' every callback. Both use the shared id counter and the per-id lookup tables filled during
''' registration.
''' </summary>
Public MustInherit Class AddinBase
    Implements IEdmAddIn5

    ''' <summary>
    ''' These four values are supplied by the subclass that `GenerateAddIn` emits. Each getter there
    ''' returns a constant baked in at generation time: a Unix-seconds timestamp, the profile path,
    ''' the vault-profile flag and the service port.
    ''' </summary>
    Protected MustOverride ReadOnly Property BuildTimeStamp As Integer
    Protected MustOverride ReadOnly Property ProfilePath As String
    Protected MustOverride ReadOnly Property IsVaultProfile As Boolean
    Protected MustOverride ReadOnly Property ServicePort As Integer

    ''' <summary>
    ''' Key names for values stored on task properties and task instances through `SetValEx` and
    ''' `GetValEx`.
    ''' </summary>
    Public Class TaskPropertyNames

        ''' <summary>
        ''' Written by `OnTaskSetupButton` when a setup page is accepted, and read back by
        ''' `OnTaskSetup` and `GetTaskId`. It links a vault task to a profile task definition.
        ''' </summary>
        Public Const TaskDefinitionId As String = "ObveVik.TaskDefinitionId"
        Public Const TaskVariableNames As String = "ObveVik.TaskVariableNames"
        Public Const TaskVariableValues As String = "ObveVik.TaskVariableValues"

        ''' <summary>
        ''' Holds the task variable dictionary as an XML string. `SetTaskVariables` writes it after
        ''' a task launch, and `GetTaskVariables` reads it when the task runs.
        ''' </summary>
        Public Const TaskVariableDictionary As String = "ObveVik.TaskVariables"

    End Class

#Region "Fields"

    Private _commandIds As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' Seed of the id counter. `GetNextId` pre-increments it, so the first id handed out is 1001.
    ''' That keeps generated ids clear of `_settingsCommandId` (1). The counter is never reset, so
    ''' ids keep growing across registrations within the same instance.
    ''' </summary>
    Private _id As Integer = 1000
    ''' <summary>
    ''' Maps add-in hook ids to wrappers. `IsHookvalid` and `OnHook` walk all of its values, so
    ''' every registered hook is checked for each hook callback.
    ''' </summary>
    Private _hooks As Dictionary(Of Integer, HookWrapper)
    ''' <summary>
    ''' Maps the id passed to `AddCmd` to its profile command. `OnCommand` looks the menu callback's
    ''' `mlCmdID` up here.
    ''' </summary>
    Private _commands As Dictionary(Of Integer, CommandDefinition)
    Private _tasks As Dictionary(Of Integer, TaskDefinition)
    Private _settingsCommandId As Integer = 1
    Private _settingsFileName As String = "settings.xml"
    Private _log As Log
    Private _window As ProgressWindow
    ''' <summary>
    ''' Written by `ShowProgressSTA`, possibly on another thread, and read by `ShowProgress` after
    ''' the window closes. It stays `Nothing` if the window threw.
    ''' </summary>
    Private _result As ProgressResult
    ''' <summary>
    ''' Exists only while `ShowProgress` waits on a worker STA thread. `ShowProgressSTA` signals it
    ''' only when it is non-null.
    ''' </summary>
    Private _progressReady As AutoResetEvent
    ''' <summary>
    ''' The setup page and its WinForms host are kept from the `TaskSetup` callback, so
    ''' `OnTaskSetupButton` can read the page's `DataContext` back when the dialog is confirmed.
    ''' </summary>
    Private _currentSetupPage As TaskSetup
    Private _currentSetupPageHost As TaskSetupHost

#End Region

#Region "ObveVik classes"

    Public Class SettingsFoundException
        Inherits System.Exception
    End Class

    ''' <summary>
    ''' Input for `ShowProgress`: a window title and an ordered list of operations. `GetAddInInfo`
    ''' runs this list in order when it skips the window.
    ''' </summary>
    Public Class ProgressParameters
        Public Property Title As String
        Public Property Operations As New List(Of RunActionOperation)
    End Class

#End Region ' ObveVik classes

#Region "Public Properties"

    ''' <summary>
    ''' Lazily creates a log on first use. Because `NewLog` has a `CallerMemberName` parameter, this
    ''' lazy call names the log file after this property.
    ''' </summary>
    Private ReadOnly Property Log As Log
        Get
            If _log Is Nothing Then
                NewLog()
            End If

            Return _log
        End Get
    End Property

#End Region ' Public Properties

    ''' <summary>
    ''' Builds a file name from the product name, the given log name and the local time, zero-padded
    ''' as year_month_day-hour_minute_second. For a log name "Menu", the result is "&lt;product&gt;
    ''' (Menu) YYYY_MM_DD-hh_mm_ss.log".
    ''' </summary>
    Private Function CreateNewLogFileName(logName As String) As String
        Dim currentTime = DateTime.Now
        Dim logTime = String.Format("{0:0000}_{1:00}_{2:00}-{3:00}_{4:00}_{5:00}", currentTime.Year, currentTime.Month, currentTime.Day, currentTime.Hour, currentTime.Minute, currentTime.Second)

        Return String.Format("{0} ({1}) {2}.log", My.Application.Info.ProductName, logName, logTime)
    End Function

    ''' <summary>
    ''' Replaces `_log` with a new instance. When no name is passed, the calling member's name is
    ''' used, for example "Log" from the lazy property.
    ''' </summary>
    Private Sub NewLog(<CallerMemberName> Optional name As String = "Unknown")
        Try
            ' The log folder and an on/off switch come from registry values. `TryParse` leaves
            ' `logFlag` False when the value is missing or is not "True"/"False", so saving is off
            ' unless it is explicitly enabled.
            Using regkey As Microsoft.Win32.RegistryKey = RegistryHelper.GetRegistryKey("Software\Garneria Software\ObveVik 6\Service", False)
            Dim logPath As String = RegistryHelper.ReadRegistryValue(regkey, "LogPath", True)
            Dim logFlag As Boolean = False
            Boolean.TryParse(RegistryHelper.ReadRegistryValue(regkey, "Logging", True), logFlag)
            Dim logFileName As String = String.Format("{0}\{1}", logPath, CreateNewLogFileName(name))

            _log = New Log(logFileName)
            _log.SaveFlag = logFlag
            End Using
        Catch ex As Exception

            ' Any failure reading the registry falls back to a fixed path with saving turned off,
            ' so logging calls still have a target.
            _log = New Log("C:\ProgramData\GarneRia Software\ObveVik 6\Logs\Epdm")
            _log.SaveFlag = False

        End Try
    End Sub

    Private Sub LogVaultInformation(vault As IEdmVault15)
        Log.AppendLineSeparator()
        Log.AppendLine("Vault information...")
        Log.AppendLine("Name: {0}", vault.Name)
        Log.AppendLine("Root folder path: {0}", vault.RootFolderPath)
        Log.AppendLine("Silent mode: {0}", vault.SilentMode)
        Log.AppendLine("Language: {0}", vault.Language.ToString())
    End Sub

    ''' <summary>
    ''' Builds the step that asks `ServiceHelper` to keep the service on `ServicePort` running. Its
    ''' `Positions` value comes from the helper's maximum operation count. It is added first to the
    ''' operation list whenever auto restart is on.
    ''' </summary>
    Private Function CreateKeepAlive() As RunActionOperation
        Return New RunActionOperation("Start service", Sub(token, operation) ServiceHelper.KeepAlive(Log, token, operation, ServicePort)) With {.Positions = ServiceHelper.GetKeepAliveMaxOperationCount()}
    End Function

    Private Sub ShowDisabledMessage()
        Dim msg As New Text.StringBuilder
        msg.AppendLine("WARNING!")
        msg.AppendLine("ObveVik Add-in is in DISABLED mode on this workstation.")
        msg.AppendLine("Unexpected results may occur.")

        ShowTimerWindow(msg.ToString)
    End Sub

    ''' <summary>
    ''' Combines the assembly build, the revision padded to five digits, and `BuildTimeStamp`. For
    ''' example, build 3 and revision 42 give "300042", which is parsed and then has the timestamp
    ''' added. If the parse or the Integer addition overflows, the exception is swallowed and 0 is
    ''' returned.
    ''' </summary>
    Private Function CreateAddinVersion() As Integer
        Dim build As Integer = My.Application.Info.Version.Build
        Dim revision As Integer = My.Application.Info.Version.Revision
        Dim addinVer As Integer = 0

        Try
            addinVer = Integer.Parse(String.Format("{0}{1:00000}", build, revision)) + BuildTimeStamp
        Catch ex As Exception

        End Try

        Return addinVer


    End Function

    Private Sub RestartWorkstation()
        Process.Start("cmd.exe /c shutdown", "-rf")
    End Sub

    ''' <summary>
    ''' Registration entry point. It fills `poInfo`, adds the Settings menu item, and, unless the
    ''' add-in is disabled, registers commands and hooks from the profile connection. Any failure is
    ''' logged and shown in a timer window rather than rethrown, and the log is always saved at the
    ''' end.
    ''' </summary>
    Public Sub GetAddInInfo(ByRef poInfo As EdmAddInInfo, ByVal poVault As EPDM.Interop.epdm.IEdmVault5, ByVal poCmdMgr As EPDM.Interop.epdm.IEdmCmdMgr5) Implements IEdmAddIn5.GetAddInInfo
        Dim lastVault As IEdmVault15 = Nothing
        Dim lastAddinVersion As Integer = 0
        Dim connection As EpdmConnection = Nothing
        Dim settings As AddinSettingsWrapper = Nothing
        ' The lookup tables are recreated on every registration. Ids from an earlier registration
        ' therefore no longer resolve, although `_id` keeps counting.
        _hooks = New Dictionary(Of Integer, HookWrapper)
        _commands = New Dictionary(Of Integer, CommandDefinition)
        _tasks = New Dictionary(Of Integer, TaskDefinition)
        _commandIds = New Dictionary(Of String, Integer)


        Try

            NewLog("Register Add-in")
            Log.AppendLine("Registering add-in...")

            lastVault = poVault
            LogVaultInformation(lastVault)

            poInfo.mbsCompany = My.Application.Info.CompanyName
            poInfo.mbsDescription = My.Application.Info.Description
            poInfo.mbsAddInName = My.Application.Info.ProductName

            Dim build As Integer = My.Application.Info.Version.Build
            Dim revision As Integer = My.Application.Info.Version.Revision
            Dim addinVer As Integer = CreateAddinVersion()
            poInfo.mlAddInVersion = addinVer
            poInfo.mlRequiredVersionMajor = 15
            poInfo.mlRequiredVersionMinor = 0

            ' If `ReadSettings` throws, `settings` stays `Nothing`, and the disabled-warning check
            ' after the `Try` skips itself.
            settings = ReadSettings(lastVault)

            connection = Nothing

            Log.AppendLineSeparator()
            Log.AppendLine("Company: {0}", poInfo.mbsCompany)
            Log.AppendLine("Description: {0}", poInfo.mbsDescription)
            Log.AppendLine("Add-in Name: {0}", poInfo.mbsAddInName)
            Log.AppendLine("Build: {0}", build)
            Log.AppendLine("Revision: {0}", revision)
            Log.AppendLine("Add-in Version: {0}", poInfo.mlAddInVersion)
            Log.AppendLine("Version support: {0}.{1}", poInfo.mlRequiredVersionMajor, poInfo.mlRequiredVersionMinor)

            ' Add top menu item.
            poCmdMgr.AddCmd(_settingsCommandId, "Settings", EdmMenuFlags.EdmMenu_Administration, "", "", -1, 0)


            ' The Settings menu item is added before this check, so it stays available even in
            ' disabled mode.
            If settings.DisableAddin Then
                Log.AppendLine("Add-in is in DISABLED mode. Skipping functional registrations.")
            Else
                Dim pp As New ProgressParameters
                pp.Title = "Register add-in"
                Dim autoRestart As Boolean = settings.AutoRestart()
                Log.AppendLine("Auto restart mode: {0}", autoRestart)
                If autoRestart Then
                    pp.Operations.Add(CreateKeepAlive())
                End If
                ' The lambdas assign and read the captured local `connection`. The order matters:
                ' the connection step must finish before the command and hook steps read it, or
                ' they see `Nothing` and register nothing.
                pp.Operations.Add(New RunActionOperation("Get vault connection", Sub(token, operation) connection = GetConnection(lastVault, settings)))
                lastAddinVersion = poInfo.mlAddInVersion
                pp.Operations.Add(New RunActionOperation("Register commands", Sub(token, operation) RegisterCommands(lastVault, poCmdMgr, connection, lastAddinVersion)))
                pp.Operations.Add(New RunActionOperation("Register hooks", Sub(token, operation) RegisterHooks(lastVault, poCmdMgr, connection)))

                ' When the service already answers, the steps run inline with a non-cancelable
                ' token and no window, so their exceptions propagate straight to the `Catch`.
                ' Otherwise the progress window runs them, and a failed or missing result is
                ' turned into an exception.
                If ServiceHelper.IsPingable(Log, ServicePort) Then
                    Dim token As New CancellationToken(False)
                    For Each op In pp.Operations
                        op.Work(token)
                    Next
                Else
                    ShowProgressAndThrow(pp, "Could not register add-in")
                End If

            End If
        Catch ex As Exception
            ' Only the message is shown to the user, while the log also gets the stack trace.
            Log.AppendLine("Failed to load add-in: {0}", My.Application.Info.ProductName)
            Log.AppendLine("Exception occured.")
            Log.AppendLine(ex.Message)
            Log.AppendLine(ex.StackTrace)

            Dim msg As New Text.StringBuilder
            msg.AppendLine(String.Format("Failed to load add-in: {0}", My.Application.Info.ProductName))
            msg.AppendLine(ex.Message)

            ShowTimerWindow(msg.ToString())

        End Try

        ' If disabled show message
        If Not settings Is Nothing Then
            ' The warning appears only when both the disabled flag and the show-warning flag are
            ' set.
            If settings.DisableAddin And settings.ShowDisabledWarning Then
                ShowDisabledMessage()
            End If
        End If

        ' Saving happens in a separate `Try` so that a log write failure cannot mask or replace
        ' the registration outcome.
        Try
            Log.Save()
        Catch ex As Exception

            Dim msg As New Text.StringBuilder
            msg.AppendLine(String.Format("Failed to save log file: {0}", Log.Path))
            msg.AppendLine(ex.Message)

            ShowTimerWindow(msg.ToString())

        End Try
    End Sub

    ''' <summary>
    ''' Shows a modal timer window. The title line and the extra action button appear only when a
    ''' title or an action is given, and `otherAction` runs only when the dialog returns True.
    ''' </summary>
    Private Sub ShowTimerWindow(msg As String, Optional otherAction As Action = Nothing, Optional buttonText As String = "", Optional messageTitle As String = "")
        Dim tw As New TimerWindow
        tw.TimerData.Title = "ObveVik Add-in"
        tw.TimerData.Message = msg
        If Not String.IsNullOrEmpty(buttonText) Then
            tw.TimerData.ButtonTextFormat = buttonText
        End If
        If Not String.IsNullOrEmpty(messageTitle) Then
            tw.TimerData.MessageTitle = messageTitle
            tw.TitleVisibility = Visibility.Visible
        End If
        If Not otherAction Is Nothing Then
            tw.OtherVisibility = Visibility.Visible
        End If
        tw.Start()
        Dim username As Nullable(Of Boolean) = tw.ShowDialog

        ' With no action supplied, the dialog result is forced to False, so `otherAction` is never
        ' invoked on a null reference. A `Nothing` dialog result also counts as False in the `If`
        ' below.
        username = If(Not otherAction Is Nothing, username, False)

        If username Then
            otherAction.Invoke()
        End If


    End Sub

    ''' <summary>
    ''' Pre-increments the shared counter. Commands, hooks and task menu commands all draw ids from
    ''' this one sequence, so no two of them share an id within an instance.
    ''' </summary>
    Private Function GetNextId() As Integer
        _id += 1
        Return _id
    End Function

    ''' <summary>
    ''' Kills every explorer process, then scans again and only starts a new one if none survived.
    ''' Any exception during either pass is logged, and no restart happens.
    ''' </summary>
    Private Sub RestartExplorer()
        Dim procName As String = "explorer.exe"
        Dim explorerKilled As Boolean = False
        Try
            For Each proc In Process.GetProcesses()
                If String.Equals(proc.ProcessName, procName, StringComparison.InvariantCultureIgnoreCase) Then
                    Log.AppendLine("Killing proc: {0} ({1})", proc.ProcessName, proc.Id)
                    proc.Kill()
                End If
            Next
            explorerKilled = True

            For Each proc In Process.GetProcesses()
                If String.Equals(proc.ProcessName, procName, StringComparison.InvariantCultureIgnoreCase) Then
                    Log.AppendLine("Failed to kill proc: {0} ({1})", proc.ProcessName, proc.Id)
                    explorerKilled = False
                End If
            Next

            If explorerKilled Then
                Log.AppendLine("Starting proc: {0}", procName)
                Process.Start(procName)
            End If

        Catch ex As Exception
            Log.AppendLine("Could not restart: {0}", procName)
            Log.AppendLine(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' ORs all given flag values into one mask and logs each flag name. For example, flags 1 and 4
    ''' yield 5. An empty sequence yields 0.
    ''' </summary>
    Private Function GetMenuFlagsBitMask(menuFlags As IEnumerable(Of Integer)) As EdmMenuFlags
        Log.Append("Flags:")
        Dim mask As EdmMenuFlags = 0
        ' `ElementAtOrDefault` re-walks the sequence for each index. The first flag is assigned
        ' rather than ORed, which gives the same result as ORing into 0.
        For i As Integer = 0 To menuFlags.Count - 1
            Dim flag As EdmMenuFlags = menuFlags.ElementAtOrDefault(i)
            If i = 0 Then
                mask = flag
            Else
                mask = mask Or flag
            End If
            Log.Append(" ")
            Log.Append(flag.ToString)
        Next
        Log.AppendLine(String.Empty)

        Return mask
    End Function

    ''' <summary>
    ''' Registers one vault menu command per profile command. When `connection` is `Nothing`, it
    ''' registers none but still empties `_commands`.
    ''' </summary>
    Private Sub RegisterCommands(poVault As IEdmVault5, poCmdMgr As IEdmCmdMgr5, connection As EpdmConnection, addinVersion As Integer)
        _commands.Clear()
        Log.AppendLineSeparator()
        Log.AppendLine("Registering commands...")

        If Not connection Is Nothing Then

            For Each def In connection.Commands
                ' The add-in version is appended to each menu text. For example, "Export" with
                ' version 300042 appears as "Export (300042)".
                Dim menuStr As String = String.Format("{0} ({1})", def.MenuString, addinVersion)
                ' This generated id, not the profile's own command id, is what the vault passes
                ' back in `mlCmdID`. The dictionary links the two.
                Dim addinId As Integer = GetNextId()
                _commands.Add(addinId, def)

                Log.AppendLineSeparator()
                Log.AppendLine("Registering command: {0}", def.Name)
                Log.AppendLine("Id: {0}", def.Id)
                Log.AppendLine("Add-in id: {0}", addinId)
                Log.AppendLine("Menu string: {0}", menuStr)
                ' Get menu flags
                Dim flags As EdmMenuFlags = GetMenuFlagsBitMask(def.MenuFlags)
                ' Add menu item
                poCmdMgr.AddCmd(addinId, menuStr, flags, def.StatusBarHelp, def.ToolbarToolTip, -1, 0)
                Log.AppendLine("Command {0} registered.", def.Name)
                Log.AppendLineSeparator()

            Next

            Log.AppendLine("Commands registered.")
        End If
    End Sub

    ''' <summary>
    ''' Collects a distinct list of callback types and hooks each one once with the command manager.
    ''' Individual hook wrappers are kept in `_hooks` for filtering in `OnCmd`.
    ''' </summary>
    Private Sub RegisterHooks(poVault As IEdmVault5, poCmdMgr As IEdmCmdMgr5, connection As EpdmConnection)
        _hooks.Clear()

        Log.AppendLineSeparator()
        Log.AppendLine("Registering hooks...")
        If Not connection Is Nothing Then
            ' Task callback types are hooked whenever the profile defines at least one task,
            ' independent of the hook definitions.
            Dim typesForHooks As New List(Of EdmCmdType)
            Log.AppendLine("Task count: {0}", connection.Tasks.Count)
            If connection.Tasks.Count > 0 Then
                typesForHooks.Add(EdmCmdType.EdmCmd_TaskRun)
                typesForHooks.Add(EdmCmdType.EdmCmd_TaskLaunch)
                typesForHooks.Add(EdmCmdType.EdmCmd_TaskSetup)
                typesForHooks.Add(EdmCmdType.EdmCmd_TaskSetupButton)
            End If
            Log.AppendLine("Card button count: {0}", connection.CardButtons.Count)
            ' This callback type is hooked only when the profile has card buttons. `OnCmd` routes
            ' the same value to `OnCardButton`.
            If connection.CardButtons.Count > 0 Then
                typesForHooks.Add(CType(37, EdmCmdType))
            End If
            For Each def In connection.Hooks
                Dim wrapper As HookWrapper = HookWrapper.Create(def)
                Dim addinHookId As Integer = GetNextId()
                _hooks.Add(addinHookId, wrapper)

                Log.AppendLineSeparator()
                Log.AppendLine("Processing hook: {0}", def.Name)
                Log.AppendLine("Id: {0}", def.Id)
                Log.AppendLine("Add-in id: {0}", addinHookId)
                Log.AppendLine("Wrapper: {0}", wrapper.GetType.Name)
                Log.Append("Types:")

                ' Several hook definitions can share one callback type. The `Contains` check keeps
                ' the type list distinct, so `AddHook` is called once per type.
                Dim cmdType As EdmCmdType = def.Type.CommandId
                If Not typesForHooks.Contains(cmdType) Then
                    typesForHooks.Add(cmdType)
                End If

                Log.AppendLine(String.Empty)
                Log.AppendLine("Hook {0} processed.", def.Name)
                Log.AppendLineSeparator()
            Next

            Log.Append("Registering types:")
            For Each t In typesForHooks
                Log.Append(" {0}", t.ToString)
                poCmdMgr.AddHook(t, Nothing)
            Next
            Log.AppendLine(String.Empty)
            Log.AppendLineSeparator()
            Log.AppendLine("Hooks registered.")
        End If
    End Sub


    Private Sub RegisterTasks(poInfo As EdmAddInInfo, poVault As IEdmVault5, poCmdMgr As IEdmCmdMgr5, connection As EpdmConnection)

    End Sub

    ''' <summary>
    ''' Builds settings from the subclass's fixed profile path and vault-profile flag. The wrapper
    ''' also receives the vault root folder path. It is re-read on every callback, not cached.
    ''' </summary>
    Private Function ReadSettings(vault As IEdmVault15) As AddinSettingsWrapper
        Log.AppendLineSeparator()
        Log.AppendLine("Reading settings...")

        Dim settings As AddinSettings = New AddinSettings
        settings.ProfilePath = Me.ProfilePath
        settings.IsVaultProfile = Me.IsVaultProfile

        Dim wrapper As AddinSettingsWrapper = New AddinSettingsWrapper(settings, vault.RootFolderPath)

        Log.AppendLine("Profile path: {0}", settings.ProfilePath)

        Return wrapper

    End Function

    ''' <summary>
    ''' Runs the progress window and turns any non-success into an exception. The operation's own
    ''' exception is rethrown when there is one. Otherwise a new `EpdmAddinException` carrying
    ''' `unknownMessage` is thrown, which also covers the window crashing before it produced a
    ''' result.
    ''' </summary>
    Private Sub ShowProgressAndThrow(params As ProgressParameters, unknownMessage As String)
        Dim result As ProgressResult = ShowProgress(params)
        If result Is Nothing OrElse result.Result = False Then
            If result IsNot Nothing AndAlso Not result.Exception Is Nothing Then
                Throw result.Exception
            Else
                Throw New EpdmAddinException(unknownMessage)
            End If
        End If
    End Sub

    ''' <summary>
    ''' WPF windows need an STA thread. An STA caller shows the window directly. Any other caller
    ''' starts a dedicated STA thread and blocks on `_progressReady` until that thread signals, then
    ''' reads the shared `_result`.
    ''' </summary>
    Public Function ShowProgress(params As ProgressParameters) As ProgressResult
        Dim result As ProgressResult = Nothing
        If Thread.CurrentThread.GetApartmentState = ApartmentState.STA Then
            _result = Nothing
            ShowProgressSTA(params)
            result = _result
        Else
            _result = Nothing
            _progressReady = New AutoResetEvent(False)


            ' The parameters are passed through `Thread.Start`'s object argument, which is why
            ' `ShowProgressSTA` takes `Object` and casts it.
            Dim pt As New Thread(AddressOf ShowProgressSTA)
            pt.SetApartmentState(ApartmentState.STA)
            pt.Start(params)

            ' This waits without a timeout, relying on `ShowProgressSTA` reaching its `Set` call
            ' on both the normal and the exception path.
            _progressReady.WaitOne()
            _progressReady.Dispose()
            _progressReady = Nothing

            result = _result
        End If
        Return result
    End Function


    ''' <summary>
    ''' Shows the modal progress window, which runs the operations, and stores its result in
    ''' `_result`. Exceptions are reported in a message box instead of propagating, so the waiting
    ''' caller is still released.
    ''' </summary>
    Public Sub ShowProgressSTA(p As Object)
        Try

            Dim params As ProgressParameters = DirectCast(p, ProgressParameters)

            _window = New ProgressWindow
            _window.Title = params.Title
            _window.Tasks.AddRange(params.Operations)

            _window.ShowDialog()
            _result = _window.Result
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, "Error when processing task")
        End Try
        ' The event exists only when called through the worker-thread branch of `ShowProgress`. In
        ' the direct STA branch, there is nothing to signal.
        If Not _progressReady Is Nothing Then
            _progressReady.Set()
        End If

    End Sub

    ''' <summary>
    ''' `GetVaultViews` fills the array passed by reference, so the empty initial array is replaced
    ''' by the call's output.
    ''' </summary>
    Private Function GetVaultNames(vault As IEdmVault15) As IEnumerable(Of EdmViewInfo)
        Dim views() As EdmViewInfo = New EdmViewInfo() {}

        ' Get view info.
        DirectCast(vault, EPDM.Interop.epdm.IEdmVault11).GetVaultViews(views, False)

        Return views
    End Function

    ''' <summary>
    ''' Brings every file in the profile's vault folder up to the latest vault version on the local
    ''' disk. If the folder is not found in the vault, a `ProfileLoadException` is thrown.
    ''' </summary>
    Private Sub GetFolderFileCopies(vault As IEdmVault15, profilePath As String)
        'Get the folder on the local disk where the file will go.
        Log.AppendLine("Retrieving local copy for profile: {0}", profilePath)

        Dim profileFolderPath As String = IO.Path.GetDirectoryName(profilePath)

        Log.AppendLine("Profile folder is: {0}", profileFolderPath)

        Dim poLocalFolder As IEdmFolder5 = vault.GetFolderFromPath(profileFolderPath)

        If poLocalFolder Is Nothing Then
            Throw New ProfileLoadException("Could not find profile folder from vault: " & profileFolderPath)
        End If

        'Iterate through all the files in the currently selected folder.
        Dim fPos As IEdmPos5 = poLocalFolder.GetFirstFilePosition()
        ' The vault's position object drives iteration. `GetNextFile` advances it, and the loop
        ' ends when it reports null.
        While fPos.IsNull <> True

            'Get the next file object.
            Dim poSelFile As IEdmFile5 = poLocalFolder.GetNextFile(fPos)
            Log.AppendLine("Processing file: {0}", poSelFile.Name)

            'Check if the local file's version is older than the current 
            'version in the vault.
            Dim CurrentVersion As Integer = poSelFile.GetLocalVersionNo(poLocalFolder.ID)
            Dim VaultVersion As Integer = poSelFile.CurrentVersion
            ' A file is copied only when the vault version is strictly greater than the local one.
            ' Equal or newer local versions are left alone.
            If VaultVersion > CurrentVersion Then

                'if the Vault version is newer, then re-download the vault copy.

                Log.AppendLine("Current file version {0} is newer than local version {1}", VaultVersion, CurrentVersion)
                Log.AppendLine("Getting latest version of the file...")
                poSelFile.GetFileCopy(0, Nothing, poLocalFolder.ID, 1, "")
                Log.AppendLine("Done.")
            Else
                Log.AppendLine("Current file version {0} is same as or older than local version {1}", VaultVersion, CurrentVersion)
                Log.AppendLine("Do not get file copy.")
                Log.AppendLine("Done.")
            End If
        End While
    End Sub

    ''' <summary>
    ''' Resolves the profile connection for the current vault. It loads the profile through the
    ''' service, finds the local vault view whose name matches the vault name ignoring case, and
    ''' then selects the profile connection whose `VaultId` equals that view's id. Each missing step
    ''' throws its own exception type.
    ''' </summary>
    Private Function GetConnection(vault As IEdmVault15, settings As AddinSettingsWrapper) As EpdmConnection
        Dim connection As EpdmConnection = Nothing

        Dim profilePath As String = settings.ProfilePath

        Log.AppendLineSeparator()
        Log.AppendLine("Reading connection from profile...")
        Log.AppendLine("Load profile: {0}", profilePath)

        Dim loadedProfile As Profile = ServiceHelper.LoadProfile(profilePath, Log, ServicePort)

        If loadedProfile Is Nothing Then
            Throw New ProfileLoadException(String.Format("Could not load profile: {0}", profilePath))
        End If

        Log.AppendLine("Read vault views...")

        Dim views As IEnumerable(Of EdmViewInfo) = GetVaultNames(vault)

        Log.AppendLine("Find vault view with name: {0}", vault.Name)

        ' If several views share the vault name, the first one decides the id used for the lookup.
        Dim viewInfosForVault As IEnumerable(Of EdmViewInfo) = views.Where(Function(v) v.mbsVaultName.Equals(vault.Name, StringComparison.InvariantCultureIgnoreCase))

        If viewInfosForVault.Count = 0 Then
            Throw New UnknowVaultException(String.Format("Vault views does not contain vault name: {0}", vault.Name))
        End If

        Dim vaultViewId As String = viewInfosForVault.First.mbsVaultID

        Log.AppendLine("Find Epdm connection with ID: {0}", vaultViewId)

        ' This is a plain `=` string comparison, unlike the name match above, so the id must match
        ' exactly as stored in the profile.
        connection = loadedProfile.EpdmConnections.Where(Function(c) c.VaultId = vaultViewId).FirstOrDefault

        If connection Is Nothing Then
            Throw New EpdmConnectionException(String.Format("Profile does not contain vault: {0} ({1})", vault.Name, vaultViewId))
        End If

        Log.AppendLine("Connection found.")

        Return connection

    End Function

    ''' <summary>
    ''' Returns the value of the first variable of the given type, but only when that value is a
    ''' string. A missing variable or a non-string value yields an empty string.
    ''' </summary>
    Private Function GetVariableValue(cd As CommandData, type As CommandVariableType) As String
        Dim value As String = String.Empty

        'search if command variable with the defined type is found. If found, then return the value of the variable.
        Dim variable As CommandVariable = (From v In cd.Variables Where v.Type = type).FirstOrDefault

        If Not variable Is Nothing Then
            If Not variable.Value Is Nothing And TypeOf variable.Value Is String Then
                value = variable.Value
            End If
        End If

        Return value

    End Function

    ''' <summary>
    ''' Logs every command data followed by its 1-based position, in enumeration order.
    ''' </summary>
    Private Sub LogCommandDatas(datas As IEnumerable(Of CommandData))
        Log.AppendLineSeparator()
        Log.AppendLine("Command datas:")
        Dim position As Integer = 0
        For Each cd As CommandData In datas
            position += 1
            LogCommandData(cd)
            Log.AppendLine("Position: {0}", position)
        Next
    End Sub

    Private Sub LogCommandData(cd As CommandData)
        Log.AppendLineSeparator()
        For Each variable In cd.Variables
            Log.AppendLine("{0}: {1}", variable.Type.ToString, variable.Value)
        Next
    End Sub

    ''' <summary>
    ''' Defines the callback for command.
    ''' </summary>
    Public Sub OnCmd(ByRef poCmd As EdmCmd, ByRef ppoData As EdmCmdData()) Implements IEdmAddIn5.OnCmd
        ' These locals are captured by the operation lambdas. Assignments made inside a step, such
        ' as `datas`, `connection` and `taskVariables`, are visible to later steps and to the code
        ' after the progress window.
        Dim settings As AddinSettingsWrapper = Nothing
        Dim connection As EpdmConnection = Nothing
        ' Vault from last command callback.
        Dim lastVault As IEdmVault15 = Nothing
        Dim lastAddinVersion As Integer
        Dim lastProfile As String

        ' Set task variables
        Dim taskVariables As Dictionary(Of String, String) = Nothing

        ' Task-details callbacks return at once, without creating a log or touching settings.
        If poCmd.meCmdType = EdmCmdType.EdmCmd_TaskDetails Then
            Return
        End If

        Try

            lastVault = CType(poCmd.mpoVault, IEdmVault15)

            lastAddinVersion = CreateAddinVersion()
            lastProfile = lastVault.Name

            Dim userName As String = My.Application.Info.ProductName

            ' Settings are read before `NewLog` below, so their log lines go to whichever log
            ' instance existed before this callback.
            settings = ReadSettings(lastVault)

            ' The enum name minus its prefix names the log file. For example, `EdmCmd_Menu`
            ' becomes "Menu".
            Dim cmdName As String = poCmd.meCmdType.ToString.Replace("EdmCmd_", String.Empty)

            NewLog(cmdName)
            Log.AppendLine("Processing add-in command...")

            Log.AppendLineSeparator()
            Log.AppendLine("Command type: {0}", poCmd.meCmdType.ToString)

            ' Check if settings command.
            If poCmd.meCmdType = EdmCmdType.EdmCmd_Menu AndAlso
            poCmd.mlCmdID = _settingsCommandId Then
                ' The Settings menu item only opens the settings window. None of the parsing,
                ' connection or progress steps below run for it.
                OpenSettings(lastVault)
                Exit Try
            End If

            ' In disabled mode, launches are canceled and runs are marked failed, so the vault
            ' does not wait on tasks the add-in will not perform. All other callbacks are simply
            ' skipped.
            If settings.DisableAddin Then
                Log.AppendLine("Add-in is in DISABLED mode. Skipping command processing.")
                If poCmd.meCmdType = EdmCmdType.EdmCmd_TaskLaunch Then
                    Log.AppendLine("Add-in is disabled-> cancel task launch")
                    poCmd.mbCancel = 1
                ElseIf poCmd.meCmdType = EdmCmdType.EdmCmd_TaskRun Then
                    Log.AppendLine("Add-in is disabled-> cancel task run and fail")
                    TryCast(poCmd.mpoExtra, IEdmTaskInstance).SetStatus(EdmTaskStatus.EdmTaskStat_DoneFailed, 0, "Add-in is in DISABLED mode.")
                    poCmd.mbCancel = 1
                End If
                Exit Try
            End If

            Dim pp As New ProgressParameters
            Dim datas As IEnumerable(Of CommandData) = Nothing
            taskVariables = Nothing
            Dim cmdDatas As EdmCmdData() = ppoData
            Dim cmd As EdmCmd = poCmd

            Dim autoRestart As Boolean = settings.AutoRestart()
            Log.AppendLine("Auto restart mode: {0}", autoRestart)
            If autoRestart Then
                pp.Operations.Add(CreateKeepAlive())
            End If
            ' Turns the vault's raw callback data into `CommandData` objects. If there is no raw
            ' data, `datas` stays `Nothing`. A parse failure leaves an empty list and rethrows.
            Dim setDatas As RunActionOperation = New RunActionOperation("Create command datas", Sub(token, operation)

                                                                                                     If cmdDatas Is Nothing Then
                                                                                                         Log.AppendLine("No command datas.")

                                                                                                         Exit Sub
                                                                                                     End If

                                                                                                     Try
                                                                                                         datas = CommandDataFactory.Parse(cmd, cmdDatas)
                                                                                                     Catch ex As Exception
                                                                                                         datas = New List(Of CommandData)

                                                                                                         Log.AppendLine("Exception when parsing command datas..")
                                                                                                         Throw ex
                                                                                                     End Try

                                                                                                     LogCommandDatas(datas)

                                                                                                 End Sub)
            ' Parsing runs synchronously here, outside the progress window, so a parse failure
            ' reaches the `Catch` directly. Task runs also need the variables stored on the
            ' instance at launch.
            If poCmd.meCmdType = EdmCmdType.EdmCmd_TaskRun Then
                Dim inst As IEdmTaskInstance = CType(poCmd.mpoExtra, IEdmTaskInstance)
                setDatas.Work(Nothing)
                taskVariables = GetTaskVariables(inst, datas)
            Else
                setDatas.Work(Nothing)
            End If

            ' The connection step is always queued, so any progress list that is shown reloads the
            ' profile before the case-specific step runs.
            connection = Nothing
            pp.Operations.Add(New RunActionOperation("Get connection", Sub(token, operation) connection = GetConnection(lastVault, settings)))

            ' Picks the single case-specific step by callback type. Setup callbacks queue nothing
            ' extra, and their work happens after the window.
            Select Case poCmd.meCmdType
                Case EdmCmdType.EdmCmd_Menu
                    ' Command.
                    If poCmd.mlCmdID = _settingsCommandId Then
                        pp = Nothing
                    Else
                        Dim commandId As Integer = poCmd.mlCmdID
                        pp.Title = "Run command"
                        pp.Operations.Add(New RunActionOperation("Running command...", Sub(token, operation) OnCommand(commandId, datas, settings.ProfilePath, operation, token)))
                    End If
                Case EdmCmdType.EdmCmd_TaskSetup
                    pp.Title = "Task setup"
                Case EdmCmdType.EdmCmd_TaskSetupButton
                    pp.Title = "Task setup complete"
                Case EdmCmdType.EdmCmd_TaskLaunch
                    Dim inst As IEdmTaskInstance = TryCast(poCmd.mpoExtra, IEdmTaskInstance)
                    LogTask(inst)
                    Dim tiid As String = GetTaskId(inst)


                    If String.IsNullOrEmpty(tiid) Then
                        Dim msg As String = "Could not launch task: Task id not defined."
                        Log.AppendLine(msg)
                        Throw New EpdmAddinException(msg)
                    End If

                    pp.Title = "Task launch"
                    pp.Operations.Add(New RunActionOperation("Launching task...", Sub(token, operation) taskVariables = OnTaskLaunch(tiid, datas, connection, settings.ProfilePath, operation, token)))
                Case EdmCmdType.EdmCmd_TaskRun
                    Dim inst As IEdmTaskInstance = TryCast(poCmd.mpoExtra, IEdmTaskInstance)
                    LogTask(inst)
                    Dim tiid As String = GetTaskId(inst)


                    If String.IsNullOrEmpty(tiid) Then
                        Dim msg As String = "Could not run task: Task id not defined."
                        Log.AppendLine(msg)
                        Throw New EpdmAddinException(msg)
                    End If

                    pp.Title = "Task run"
                    inst.SetStatus(EdmTaskStatus.EdmTaskStat_Running)
                    pp.Operations.Add(New RunActionOperation("Running task...", Sub(token, operation) OnTaskRun(tiid, datas, connection, settings.ProfilePath, operation, token, taskVariables)))
                ' This callback value is the one hooked in `RegisterHooks` when card buttons
                ' exist. The button's command string arrives in `mbsComment`.
                Case CType(37, EdmCmdType)

                    ' Vault card buttons
                    Dim commandString As String = poCmd.mbsComment

                    pp.Title = "Run card button"
                    pp.Operations.Add(New RunActionOperation("Running card button...", Sub(token, operation) OnCardButton(commandString, datas, connection, settings.ProfilePath, operation, token)))
                Case Else
                    ' Hooks
                    Dim hook As EdmCmdType = poCmd.meCmdType

                    ' When no registered hook accepts any of the data, no window is shown and the
                    ' profile connection is never loaded.
                    If IsHookvalid(hook, datas, lastVault) Then
                        pp.Title = "Run hook"
                        pp.Operations.Add(New RunActionOperation("Running hook...", Sub(token, operation) OnHook(hook, datas, settings.ProfilePath, operation, token, lastVault)))
                    Else
                        pp = Nothing
                    End If
            End Select

            ' A `Nothing` list means there was nothing to run, yet the follow-up switch below
            ' still runs for the callback type.
            If Not pp Is Nothing Then
                ShowProgressAndThrow(pp, "OnCmd failed")
            End If


            ' Post-processing needs the results of the steps: the launch variables, a successful
            ' run, and the loaded connection for setup.
            Select Case poCmd.meCmdType
                Case EdmCmdType.EdmCmd_TaskLaunch
                    Dim inst As IEdmTaskInstance = TryCast(poCmd.mpoExtra, IEdmTaskInstance)
                    SetTaskVariables(taskVariables, inst)
                Case EdmCmdType.EdmCmd_TaskRun
                    TryCast(poCmd.mpoExtra, IEdmTaskInstance).SetStatus(EdmTaskStatus.EdmTaskStat_DoneOK)
                Case EdmCmdType.EdmCmd_TaskSetup
                    OnTaskSetup(poCmd, connection)
                Case EdmCmdType.EdmCmd_TaskSetupButton
                    Dim result As String = poCmd.mbsComment
                    OnTaskSetupButton(poCmd, result)
            End Select

        Catch ex As Exception
            ' Mark callback canceled on exception.

            Dim msg As New Text.StringBuilder

            ' Only task runs get a failed status. Every failing callback is canceled through
            ' `mbCancel`, including those whose steps threw `WorkflowCanceledException`.
            Select Case poCmd.meCmdType
                Case EdmCmdType.EdmCmd_TaskRun
                    TryCast(poCmd.mpoExtra, IEdmTaskInstance).SetStatus(EdmTaskStatus.EdmTaskStat_DoneFailed, 0, ex.Message)
            End Select

            Log.AppendLineSeparator()
            poCmd.mbCancel = 1
            Log.AppendLine("Callback marked as canceled.")
            msg.AppendLine("OnCmd failed:")
            msg.AppendLine(ex.Message)
            msg.AppendLine(ex.StackTrace)
            Log.AppendLine(msg.ToString)

            ShowTimerWindow(msg.ToString())
        End Try

        ' The log is saved after every callback, whether it succeeded, failed or was skipped as
        ' disabled.
        Try
            Log.Save()
        Catch ex As Exception

            Dim msg As New Text.StringBuilder
            msg.AppendLine(String.Format("Failed to save log file: {0}", Log.Path))
            msg.AppendLine(ex.Message)

            ShowTimerWindow(msg.ToString())

        End Try


        Try
            ' If reading these flags throws, the vault's own message box reports it instead of a
            ' timer window.
            If Not settings Is Nothing Then
                If settings.DisableAddin And settings.ShowDisabledWarning Then
                    ShowDisabledMessage()
                End If
            End If
        Catch ex As Exception
            CType(poCmd.mpoVault, IEdmVault15).MsgBox(0, "Failed to determine disabled message settings.", EdmMBoxType.EdmMbt_OKOnly, "")
        End Try

    End Sub

    Private Function GetSettingsPath(vault As IEdmVault15) As String
        Return ProfilePath
    End Function

    ''' <summary>
    ''' Opens the settings window bound to a freshly read wrapper. It is only reached from the
    ''' Settings menu command.
    ''' </summary>
    Private Sub OpenSettings(vault As IEdmVault15)
        Dim settingsWrapper As AddinSettingsWrapper = ReadSettings(vault)
        Dim settingsWindow As AddinSettingsWindow = New AddinSettingsWindow
        settingsWindow.DataContext = settingsWrapper
        settingsWindow.ShowDialog()
    End Sub

    ''' <summary>
    ''' Runs the profile command mapped to the menu id on the service. An unknown id is only logged,
    ''' with no error. A cancel from the service becomes a `WorkflowCanceledException`, which
    ''' `OnCmd` turns into a canceled callback.
    ''' </summary>
    Private Sub OnCommand(commandId As Integer, datas As IEnumerable(Of CommandData), profilePath As String, operation As RunActionOperation, token As CancellationToken)

        If _commands.ContainsKey(commandId) Then
            Dim command As CommandDefinition = _commands(commandId)

            Log.AppendLine("Running profile command {0} on service...", command.Id)
            token.ThrowIfCancellationRequested()
            Dim result As CallbackResult = ServiceHelper.EnqueCommand(command.Id, datas.ToArray, profilePath, operation, token, Log, ServicePort)

            If result.Cancel Or result.CanceledByUser Then
                Log.AppendLine("Command canceled by user: {0}", result.CanceledByUser)
                Throw New WorkflowCanceledException(String.Format("Command canceled by workflow activity. Message: {0}", result.Message))

            End If
            Log.AppendLine("Command run on service completed. Message: {0}", result.Message)
        Else
            Log.AppendLine("Add-in command {0} not found.", commandId)
        End If

        Log.AppendLine("Command execution completed.")

    End Sub

    ''' <summary>
    ''' Returns True as soon as any hook accepts any data item for this callback type. It only
    ''' decides whether the hook step is queued, and `OnHook` repeats the full check.
    ''' </summary>
    Private Function IsHookvalid(hookType As EdmCmdType, datas As IEnumerable(Of CommandData), vault As IEdmVault15) As Boolean

        For Each hook As HookWrapper In _hooks.Values
            Log.AppendLineSeparator()
            Log.AppendLine("Validating hook...")
            Log.AppendLine("Id: {0}", hook.Definition.Id)
            Log.AppendLine("Name: {0}", hook.Definition.Name)
            Dim datap As Integer = 0
            For Each data As CommandData In datas
                datap += 1
                If hook.IsValid(hookType, data, vault) Then
                    Log.AppendLine("At least one hook is valid. Continue execution.")
                    Return True

                End If
            Next
        Next

        Return False

    End Function

    ''' <summary>
    ''' Groups data items by the hook definitions that accept them, then sends each group to the
    ''' service in turn. The first cancel stops the remaining groups.
    ''' </summary>
    Private Sub OnHook(hookType As EdmCmdType, datas As IEnumerable(Of CommandData), profilePath As String,
                    operation As RunActionOperation, token As CancellationToken, vault As IEdmVault15)
        Log.AppendLineSeparator()
        Log.AppendLine("Running hooks...")

        token.ThrowIfCancellationRequested()


        ' Keyed by definition id, so one data item can go to several hooks. Wrappers that share a
        ' definition id also share one group.
        Dim sdataHook As New Dictionary(Of String, List(Of CommandData))

        For Each hook As HookWrapper In _hooks.Values
            Log.AppendLineSeparator()
            Log.AppendLine("Processing hook...")
            Log.AppendLine("Id: {0}", hook.Definition.Id)
            Log.AppendLine("Name: {0}", hook.Definition.Name)
            Dim dataPos As Integer = 0
            For Each data As CommandData In datas
                dataPos += 1
                If hook.IsValid(hookType, data, vault) Then
                    Log.AppendLine("Hook is valid for data position: {0}", dataPos)
                    If Not sdataHook.ContainsKey(hook.Definition.Id) Then
                        sdataHook.Add(hook.Definition.Id, New List(Of CommandData))
                    End If
                    sdataHook(hook.Definition.Id).Add(data)
                Else
                    Log.AppendLine("Hook is not valid for data position: {0}", dataPos)

                End If
            Next
        Next

        token.ThrowIfCancellationRequested()

        Log.AppendLineSeparator()

        ' When no hook accepted any item, the method returns without calling the service.
        If sdataHook.Keys.Count = 0 Then
            Log.AppendLine("No hooks found.")
            Exit Sub
        Else
            Log.AppendLine("Running hooks on service...")

            For Each hook As String In sdataHook.Keys
                If sdataHook(hook).Count > 0 Then

                    Log.AppendLineSeparator()
                    Log.AppendLine("Hook: {0}", hook)
                    token.ThrowIfCancellationRequested()
                    Dim result As CallbackResult = ServiceHelper.EnqueHook(hook, sdataHook(hook).ToArray, profilePath, operation, token, Log, ServicePort)

                    If result.Cancel Or result.CanceledByUser Then
                        Log.AppendLine("Command canceled by user: {0}", result.CanceledByUser)
                        Throw New WorkflowCanceledException(String.Format("Hook canceled by workflow activity. Message: {0}", result.Message))

                    End If

                    Log.AppendLine("Hook run on service completed. Message: {0}", result.Message)


                End If

            Next
        End If

        Log.AppendLineSeparator()
        Log.AppendLine("Hooks execution completed.")

    End Sub

    ''' <summary>
    ''' Prepares the task setup dialog. It sets the task flags, builds the list of profile task
    ''' definitions with the stored one preselected, and hands a WinForms-hosted WPF page to the
    ''' vault.
    ''' </summary>
    Private Sub OnTaskSetup(ByRef poCmd As EdmCmd, connection As EpdmConnection)
        Dim settingsFlag As Integer = 26
        Log.AppendLine("Setting task flags: {0}", settingsFlag)

        Dim payload As IEdmTaskProperties = poCmd.mpoExtra
        payload.TaskFlags = settingsFlag

        Log.AppendLine("Read task flags after set: {0}", payload.TaskFlags)

        Dim settings As New TaskSetupSettings
        Dim definitions As New List(Of TaskDefinition)(connection.Tasks)

        ' The id stored by an earlier accepted setup. Without it, no definition is preselected.
        Dim tid As Object = payload.GetValEx("ObveVik.TaskDefinitionId")
        Dim tgid As String = String.Empty
        If Not tid Is Nothing And TypeOf tid Is String Then
            Dim definitionId As String = CType(tid, String)
            Dim currentTask As TaskDefinition = definitions.Where(Function(td) td.Id = definitionId).FirstOrDefault

            If Not currentTask Is Nothing Then
                settings.TaskDefinition = currentTask
            Else
                ' An id no longer present in the profile is kept as a placeholder definition at
                ' the top of the list. This keeps the current choice visible instead of silently
                ' dropping it.
                Dim noTask As New TaskDefinition
                noTask.Id = definitionId
                definitions.Insert(0, noTask)
                settings.TaskDefinition = noTask
            End If


        End If

        settings.TaskDefinitions = definitions

        ' The host and page are stored in fields because `OnTaskSetupButton` runs as a separate
        ' callback and reads the edited `DataContext` from the same page.
        _currentSetupPageHost = New TaskSetupHost
        _currentSetupPageHost.CreateControl()
        _currentSetupPageHost.Dock = System.Windows.Forms.DockStyle.Fill
        _currentSetupPage = CType(_currentSetupPageHost.ElementHost1.Child, TaskSetup)

        CType(_currentSetupPage, TaskSetup).DataContext = settings

        Dim pages As EdmTaskSetupPage() = {New EdmTaskSetupPage}
        pages(0).mbsPageName = "ObveVik Settings"
        ' The vault embeds the page by its window handle, so the host control must be created
        ' first for `Handle` to exist.
        pages(0).mlPageHwnd = _currentSetupPageHost.Handle.ToInt32
        pages(0).mpoPageImpl = _currentSetupPage

        payload.SetSetupPages(pages)

    End Sub

    Private Sub LogTaskDefinition(d As TaskDefinition)
        Log.AppendLine("Id: {0}", d.Id)
        Log.AppendLine("Name: {0}", d.Name)
        Log.AppendLine("Description: {0}", d.Description)
        Log.AppendLine("Menu string: {0}", d.MenuString)
        Log.AppendLine("Status bar help: {0}", d.StatusBarHelp)
        Log.AppendLine("Run synchronously: {0}", d.RunSynchronously)
        Log.AppendLine("Has menu command: {0}", d.HasMenuCommand)
    End Sub

    ''' <summary>
    ''' Applies the setup page's selection when the dialog result is "ok", ignoring case. Any other
    ''' result changes nothing. The chosen definition id is stored on the task, along with either
    ''' one menu command or none.
    ''' </summary>
    Private Sub OnTaskSetupButton(ByRef poCmd As EdmCmd, result As String)
        Log.AppendLineSeparator()
        Log.AppendCallerName("OnTaskSetupButton")
        Log.AppendLine("Setup result: {0}", result)

        Dim payload As IEdmTaskProperties = Nothing

        payload = poCmd.mpoExtra

        Dim settings As New TaskSetupSettings
        settings.TaskDefinition = New TaskDefinition() With {.Id = "TESTI"}

        ' The stored setup page's settings replace the default object. The default is used only
        ' when no setup page was created in this instance.
        If _currentSetupPage IsNot Nothing Then
            settings = CType(_currentSetupPage.DataContext, TaskSetupSettings)
        End If

        If String.Equals(result, "ok", StringComparison.InvariantCultureIgnoreCase) Then

            Dim task As EdmTaskMenuCmd
            Dim tasks() As EdmTaskMenuCmd

            If Not settings.TaskDefinition Is Nothing Then
                Log.AppendLine("Registering selected task:")
                LogTaskDefinition(settings.TaskDefinition)

                If settings.TaskDefinition.HasMenuCommand Then

                    ' Add task as EDM menu item
                    task = New EdmTaskMenuCmd
                    ' The menu command id comes from the shared counter, so it cannot clash with
                    ' ids given out at registration.
                    task.mlCmdID = GetNextId()
                    task.mbsMenuString = settings.TaskDefinition.MenuString
                    task.mbsStatusBarHelp = settings.TaskDefinition.StatusBarHelp
                    task.mlEdmMenuFlags = GetMenuFlagsBitMask(settings.TaskDefinition.MenuFlags)
                    tasks = New EdmTaskMenuCmd() {task}
                    payload.SetMenuCmds(tasks)
                Else
                    tasks = New EdmTaskMenuCmd() {}
                    payload.SetMenuCmds(tasks)
                End If

                ' `GetTaskId` reads this value at launch and at run time to find the task
                ' definition.
                payload.SetValEx(TaskPropertyNames.TaskDefinitionId, settings.TaskDefinition.Id)
            Else
                Log.AppendLine("No task selected.")
                tasks = New EdmTaskMenuCmd() {}
                payload.SetMenuCmds(tasks)


                ' An empty id makes later launches and runs fail with "Task id not defined."
                payload.SetValEx(TaskPropertyNames.TaskDefinitionId, String.Empty)
            End If


        End If

    End Sub

    ''' <summary>
    ''' Returns the stored task definition id. A null instance, a missing value or a non-string
    ''' value gives an empty string.
    ''' </summary>
    Private Function GetTaskId(ByRef inst As IEdmTaskInstance) As String
        Log.AppendLineSeparator()
        Log.AppendCallerName("GetTaskId")

        Dim tid As String

        If inst Is Nothing Then
            Log.AppendLine("Task instance is NULL")
            tid = String.Empty
        Else
            Dim t As Object = inst.GetValEx(TaskPropertyNames.TaskDefinitionId)
            Dim value As String = String.Empty

            If Not t Is Nothing And TypeOf t Is String Then
                value = CStr(t)
            End If

            tid = value
        End If

        Return tid
    End Function

    ''' <summary>
    ''' Rejects variable names or values containing ';', listing every offending pair in a single
    ''' `TaskVariableException`. `GetValues` and `GetDelimitedValues` split stored values on ';'.
    ''' The dictionary and every value must be non-null, because `Contains` is called on each.
    ''' </summary>
    Private Sub ValidateTaskVariables(taskVariables As IDictionary(Of String, String))
        Dim foundInvalid As Boolean = False
        Dim variables As New StringBuilder

        For Each key As String In taskVariables.Keys
            Dim value As String = taskVariables(key)

            If key.Contains(";") Or value.Contains(";") Then
                variables.AppendLine(String.Format("Name: {0} Value: {1}", key, value))
                foundInvalid = True
            End If

        Next

        Dim msg As New StringBuilder

        If foundInvalid Then
            msg.AppendLine("Parsing task variables failed: name or value cannot contain ; character")
            msg.AppendLine(variables.ToString)
            Throw New TaskVariableException(msg.ToString)
        End If
    End Sub

    Private Sub LogTask(ByRef inst As IEdmTaskInstance)
        Log.AppendLineSeparator()
        If inst Is Nothing Then
            Log.AppendLine("Task instance is null.")
        Else
            Log.AppendLine("Task Name: {0}", inst.TaskName)
            Log.AppendLine("Task Id: {0}", inst.ID)
            Log.AppendLine("Task Guid: {0}", inst.TaskGUID)
            Log.AppendLine("Instance Guid: {0}", inst.InstanceGUID)
        End If
    End Sub

    ''' <summary>
    ''' Runs the task launch on the service and returns the variables it produced. `OnCmd` stores
    ''' the returned dictionary on the task instance after the window closes. An unknown definition
    ''' id or a service cancel throws.
    ''' </summary>
    Private Function OnTaskLaunch(tid As String, datas As IEnumerable(Of CommandData), connection As EpdmConnection, profilePath As String, operation As RunActionOperation, token As CancellationToken) As Dictionary(Of String, String)
        Log.AppendLineSeparator()
        Log.AppendCallerName("OnTaskLaunch")

        token.ThrowIfCancellationRequested()

        Dim definition As TaskDefinition = connection.Tasks.Where(Function(td) td.Id = tid).FirstOrDefault

        If definition Is Nothing Then
            Dim msg As String = "Could not launch task: Task not found in profile."
            Log.AppendLine(msg)
            Throw New EpdmAddinException(msg)
        End If

        Log.AppendLine("Running task definition {0} on service", definition.Id)
        token.ThrowIfCancellationRequested()
        Dim result As TaskLaunchResult = ServiceHelper.EnqueTaskLaunch(definition.Id, datas.ToArray, profilePath, operation, token, Log, ServicePort)

        If result.Cancel Or result.CanceledByUser Then
            Log.AppendLine("Command canceled by user: {0}", result.CanceledByUser)
            Throw New WorkflowCanceledException(String.Format("Task launch canceled by workflow activity. Message: {0}", result.Message))

        End If

        Log.AppendLine("Task launch on service completed. Message: {0}", result.Message)

        ' Validation runs before the variables are returned, so a bad name or value fails the
        ' launch instead of being stored.
        ValidateTaskVariables(result.TaskVariables)

        Log.AppendLineSeparator()
        Log.AppendLine("Task launch completed.")
        token.ThrowIfCancellationRequested()

        Return result.TaskVariables
    End Function

    ''' <summary>
    ''' Runs the task on the service with the variables read back from the instance. Only a
    ''' `DoneFailed` status from the service counts as failure, and `OnCmd` marks the run `DoneOK`
    ''' afterwards.
    ''' </summary>
    Private Sub OnTaskRun(tid As String, datas As IEnumerable(Of CommandData), connection As EpdmConnection, profilePath As String, operation As RunActionOperation, token As CancellationToken, taskVariables As Dictionary(Of String, String))

        Log.AppendLineSeparator()
        Log.AppendCallerName("OnTaskRun")

        token.ThrowIfCancellationRequested()
        ' The connection comes from the preceding progress step, so it must be checked before
        ' `connection.Tasks` is read.
        If connection Is Nothing Then
            Throw New EpdmConnectionException("Connection is null.")
        End If

        If String.IsNullOrEmpty(tid) Then
            Dim msg As String = "Could not run task. Task id not defined."
            Log.AppendLine(msg)
            Throw New EpdmAddinException(msg)
        End If

        Dim definition As TaskDefinition = connection.Tasks.Where(Function(td) td.Id = tid).FirstOrDefault

        If definition Is Nothing Then
            Dim msg As String = String.Format("Could not run task: Task {0} not found in profile.", tid)
            Log.AppendLine(msg)
            Throw New EpdmAddinException(msg)
        End If

        Log.AppendLine("Running task {0} on service...", definition.Id)
        token.ThrowIfCancellationRequested()
        Dim result As TaskRunResult = ServiceHelper.EnqueTaskRun(definition.Id, datas.ToArray, profilePath, taskVariables, operation, token, Log, ServicePort)

        ' When the service reports failure, the user-cancel flag only chooses the message. Both
        ' cases throw, and `OnCmd` then marks the run failed.
        If result.Status = EdmTaskStatus.EdmTaskStat_DoneFailed Then
            Dim msg As String = String.Empty
            If result.CanceledByUser Then
                msg = String.Format("Command canceled by user.")
            Else
                msg = String.Format("Task run failed on service. Message: {0}", result.Message)
            End If
            Log.AppendLine(msg)
            Throw New EpdmAddinException(msg)
        End If

        Log.AppendLine("Task run completed on service. Message: {0} Status: {1}", result.Message, result.Status.ToString)


    End Sub

    ''' <summary>
    ''' Splits a string task value on ';'. For example, "a;b" gives two entries and an empty string
    ''' gives one empty entry. A missing or non-string value gives an empty array.
    ''' </summary>
    Private Function GetValues(propertyName As String, ByRef inst As IEdmTaskInstance) As String()
        Dim sValues As New List(Of String)

        Dim taskVariableNames As Object = inst.GetValEx(propertyName)
        If Not taskVariableNames Is Nothing And TypeOf taskVariableNames Is String Then
            Dim val As String = CStr(taskVariableNames)
            Dim variables() As String = val.Split(";"c)
            sValues.AddRange(variables)
        End If


        Return sValues.ToArray

    End Function

    ''' <summary>
    ''' Splits a string task value on ';', like `GetValues`, but also logs the raw value or its
    ''' absence.
    ''' </summary>
    Private Function GetDelimitedValues(propertyName As String, ByRef inst As IEdmTaskInstance) As String()
        Dim sValues As New List(Of String)

        Dim taskVariableNames As Object = inst.GetValEx(propertyName)
        If Not taskVariableNames Is Nothing And TypeOf taskVariableNames Is String Then
            Log.AppendLine("{0}: {1}", propertyName, taskVariableNames)
            Dim val As String = CStr(taskVariableNames)
            Dim variables() As String = val.Split(";"c)
            sValues.AddRange(variables)
        Else
            Log.AppendLine("Delimited value not found for property {0}", propertyName)
        End If


        Return sValues.ToArray

    End Function

    ''' <summary>
    ''' Rebuilds the dictionary from the XML stored at launch. A missing or empty value yields an
    ''' empty dictionary rather than `Nothing`.
    ''' </summary>
    Private Function GetTaskVariables(ByRef inst As IEdmTaskInstance, datas As IEnumerable(Of CommandData)) As Dictionary(Of String, String)
        Log.AppendLineSeparator()
        Log.Append("Getting task variables...")

        Dim taskVariables As New Dictionary(Of String, String)

        Dim val As Object = inst.GetValEx(TaskPropertyNames.TaskVariableDictionary)

        If Not val Is Nothing Then

            Dim xml As String = CStr(val)

            If Not String.IsNullOrEmpty(xml) Then
                taskVariables = DictionaryHelper.DeserializeXml(xml)
            Else
                Log.AppendLine("task variable dictionary task property value is empty.")
            End If
        Else
            Log.AppendLine("task variable dictionary task property value is null.")
        End If

        Log.AppendLine("Task variables:")
        LogTaskVariables(taskVariables)

        Return taskVariables

    End Function

    Private Sub LogTaskVariables(taskVariables As Dictionary(Of String, String))
        Log.AppendLineSeparator()
        If taskVariables Is Nothing Then
            Log.AppendLine("TaskVariables dictionary is null.")
        ElseIf taskVariables.Count = 0 Then
            Log.AppendLine("TaskVariables dictionary count is 0.")
        Else
            For Each key As String In taskVariables.Keys
                Log.AppendLine("{0} = {1}", key, taskVariables(key))
            Next
        End If
        Log.AppendLineSeparator()
    End Sub

    ''' <summary>
    ''' Serializes the dictionary to XML on the task instance. A `Nothing` dictionary writes nothing
    ''' and leaves any earlier stored value in place.
    ''' </summary>
    Private Sub SetTaskVariables(taskVariables As Dictionary(Of String, String), ByRef inst As IEdmTaskInstance)
        Log.AppendLineSeparator()
        Log.AppendLine("Setting task variables...")

        LogTaskVariables(taskVariables)

        If Not taskVariables Is Nothing Then

            Dim xml As String = DictionaryHelper.SerializeXml(taskVariables)
            inst.SetValEx(TaskPropertyNames.TaskVariableDictionary, xml)
        End If
    End Sub

    ''' <summary>
    ''' "ObveVik.Export" and "obvevik.Export" both give "Export". "ObveVik.A.B",
    ''' "Export" and "Other.Export" all give an empty string.
    ''' </summary>
    Private Function ParseObveVikCardButtonId(commandString As String) As String
        Dim id As String = String.Empty

        Dim parts() As String = commandString.Split("."c)

        If parts.Count = 2 AndAlso String.Equals(parts(0), "ObveVik", StringComparison.InvariantCultureIgnoreCase) Then
            id = parts(1)
        End If

        Return id

    End Function

    ''' <summary>
    ''' Runs the profile card button named in the command string. A string that does not parse to an
    ''' id, or an id missing from the profile, ends quietly. Only a cancel from the service throws.
    ''' </summary>
    Private Sub OnCardButton(commandString As String, datas As IEnumerable(Of CommandData), connection As EpdmConnection, profilePath As String, operation As RunActionOperation, token As CancellationToken)
        Log.AppendLineSeparator()
        Log.AppendCallerName("OnCardButton")

        token.ThrowIfCancellationRequested()
        Log.AppendLine("Command string: {0}", commandString)

        Dim definitionId As String = ParseObveVikCardButtonId(commandString)

        Log.AppendLine("Parsed definition id: {0}", definitionId)

        If String.IsNullOrEmpty(definitionId) Then
            Log.AppendLine("Parsed definition id was empty. Completed.")
            Exit Sub
        End If

        Dim buttonDefinition As CardButtonDefinition = connection.CardButtons.Where(Function(b) b.Id = definitionId).FirstOrDefault

        If buttonDefinition Is Nothing Then
            Log.AppendLine("Definition {0} not found in connection. Completed.", definitionId)
            Exit Sub
        End If

        Log.AppendLine("Running card button {0} on service...", definitionId)
        token.ThrowIfCancellationRequested()
        Dim result As CallbackResult = ServiceHelper.EnqueCardButton(buttonDefinition.Id, datas.ToArray, profilePath, operation, token, Log, ServicePort)

        If result.Cancel Or result.CanceledByUser Then
            Log.AppendLine("Command canceled by user: {0}", result.CanceledByUser)
            Throw New WorkflowCanceledException(String.Format("Card button canceled by workflow activity. Message: {0}", result.Message))
        End If

        Log.AppendLine("Card button execution on service completed. Message: {0}", result.Message)
        ' At this point `Cancel` is always False, because a True value would already have thrown
        ' above.
        Log.AppendLine("Card button activity result: {0}", result.Cancel)

    End Sub

    ''' <summary>
    ''' Writes the embedded config resource to `configPath`, with the first endpoint address's "{0}"
    ''' replaced by `port`. A missing resource or a document with no endpoint element throws.
    ''' </summary>
    Public Shared Sub ExtractAppConfig(log As Log, configPath As String, port As Integer)
        log.AppendLineSeparator()
        log.AppendCallerName(NameOf(ExtractAppConfig))

        log.AppendLine("Writing embedded resource to temp config file path: {0}", configPath)

        Dim a As System.Reflection.Assembly = GetType(AddinBase).Assembly
        Dim appconfigResourceName As String = "SolbeLia.SolidWorks.EpdmAddin.app.config"
        log.AppendLine("Reading stream from assembly: {0}", a.FullName)
        log.AppendLine("Reading resource name: {0}", appconfigResourceName)

        Using stream As IO.Stream = a.GetManifestResourceStream(appconfigResourceName)

            Using r As IO.StreamReader = New IO.StreamReader(stream)

                Dim temp As System.Xml.Linq.XDocument = System.Xml.Linq.XDocument.Parse(r.ReadToEnd())

                'Update endpoint address.
                Dim endpoint As System.Xml.Linq.XElement = temp.Descendants(System.Xml.Linq.XName.Get("endpoint")).First
                ' The `@address` XML axis reads and writes the endpoint's attribute, so the port
                ' substitution is stored directly in the document before it is saved.
                endpoint.@address = ReplacePortNumber(endpoint.@address, port)

                temp.Save(configPath)

            End Using

        End Using
        log.AppendLine("Config file extracted.")
    End Sub

    ''' <summary>
    ''' Substitutes the port only when the address contains "{0}". For example, "host:{0}/svc" with
    ''' port 8080 becomes "host:8080/svc". An address with other format items would also go through
    ''' `String.Format`.
    ''' </summary>
    Private Shared Function ReplacePortNumber(address As String, servicePort As Integer) As String
        If address.Contains("{0}") Then
            Return String.Format(address, servicePort)
        Else
            Return address
        End If
    End Function

    ''' <summary>
    ''' Generates and compiles the subclass of `AddinBase` that the vault loads. Its four property
    ''' overrides return constants computed here. The assembly gets the given COM GUID and is marked
    ''' COM-visible. The result is written to a fixed file name in `targetPath`, and the assemblies
    ''' it depends on are copied next to it.
    ''' </summary>
    Public Shared Function GenerateAddIn(profileFileName As String, targetPath As String, servicePort As Integer, guidString As String, className As String) As System.CodeDom.Compiler.CompilerResults

        ' https://docs.microsoft.com/fi-fi/dotnet/api/microsoft.visualbasic.vbcodeprovider?view=netframework-4.6.1

        Dim provider As VBCodeProvider = New VBCodeProvider
        Dim unit As New CodeCompileUnit
        Dim space As New CodeNamespace("SolbeLia.SolidWorks.EpdmAddin")
        unit.Namespaces.Add(space)

        ' The GUID is inserted as a raw code snippet inside quotes, so `guidString` must not
        ' contain quote characters.
        unit.AssemblyCustomAttributes.Add(New CodeAttributeDeclaration(New CodeTypeReference(GetType(Runtime.InteropServices.GuidAttribute)), New CodeAttributeArgument(New CodeSnippetExpression("""" & guidString & """"))))
        unit.AssemblyCustomAttributes.Add(New CodeAttributeDeclaration(New CodeTypeReference(GetType(Runtime.InteropServices.ComVisibleAttribute)), New CodeAttributeArgument(New CodePrimitiveExpression(True))))

        Dim typeDeclaration As New CodeTypeDeclaration(className)
        space.Types.Add(typeDeclaration)

        Dim constructor As New CodeConstructor
        typeDeclaration.Members.Add(constructor)

        constructor.Attributes = MemberAttributes.Public

        typeDeclaration.BaseTypes.Add(New CodeTypeReference(GetType(AddinBase)))

        Dim mp As CodeMemberProperty = New CodeMemberProperty
        mp.Name = "IsVaultProfile"
        mp.HasGet = True
        mp.HasSet = False
        ' Override plus Family produces `Protected Overrides`, which matches the `Protected
        ' MustOverride` declarations in this class.
        mp.Attributes = MemberAttributes.Override Or MemberAttributes.Family
        mp.Type = New CodeTypeReference(GetType(Boolean))

        mp.GetStatements.Add(New CodeMethodReturnStatement(New CodePrimitiveExpression(VaultHelper.IsVaultProfile(profileFileName))))

        typeDeclaration.Members.Add(mp)

        mp = New CodeMemberProperty
        mp.Name = "ProfilePath"
        mp.HasGet = True
        mp.HasSet = False
        mp.Attributes = MemberAttributes.Override Or MemberAttributes.Family
        mp.Type = New CodeTypeReference(GetType(String))

        mp.GetStatements.Add(New CodeMethodReturnStatement(New CodePrimitiveExpression(VaultHelper.StripVaultRoot(profileFileName))))

        typeDeclaration.Members.Add(mp)

        mp = New CodeMemberProperty
        mp.Name = "BuildTimeStamp"
        mp.HasGet = True
        mp.HasSet = False
        mp.Attributes = MemberAttributes.Override Or MemberAttributes.Family
        mp.Type = New CodeTypeReference(GetType(Integer))

        ' Seconds since the Unix epoch at generation time, converted to Integer. It feeds
        ' `CreateAddinVersion`, so builds generated in different seconds report different add-in
        ' versions.
        Dim timeStamp As Integer = (DateTime.UtcNow - New DateTime(1970, 1, 1, 0, 0, 0, 0)).TotalSeconds
        mp.GetStatements.Add(New CodeMethodReturnStatement(New CodePrimitiveExpression(timeStamp)))

        typeDeclaration.Members.Add(mp)

        mp = New CodeMemberProperty
        mp.Name = "ServicePort"
        mp.HasGet = True
        mp.HasSet = False
        mp.Attributes = MemberAttributes.Override Or MemberAttributes.Family
        mp.Type = New CodeTypeReference(GetType(Integer))

        mp.GetStatements.Add(New CodeMethodReturnStatement(New CodePrimitiveExpression(servicePort)))

        typeDeclaration.Members.Add(mp)

        Dim parameters As New System.CodeDom.Compiler.CompilerParameters
        parameters.CoreAssemblyFileName = GetType(Integer).Assembly.Location
        parameters.ReferencedAssemblies.Add(GetType(AddinBase).Assembly.Location)
        unit.ReferencedAssemblies.Add(GetType(AddinBase).Assembly.Location)

        ' Each referenced assembly is loaded just to learn its file location. A reference that
        ' cannot be loaded makes generation throw before compiling.
        For Each assName As Reflection.AssemblyName In GetType(AddinBase).Assembly.GetReferencedAssemblies()

            Dim a As Reflection.Assembly = Reflection.Assembly.Load(assName)

            parameters.ReferencedAssemblies.Add(a.Location)
            unit.ReferencedAssemblies.Add(a.Location)
        Next

        parameters.GenerateExecutable = False
        parameters.GenerateInMemory = False
        parameters.OutputAssembly = IO.Path.Combine(targetPath, "SolbeLia.SolidWorks.GeneratedAddIn.dll")

        ' The compiler writes the DLL to disk, because `GenerateInMemory` is False.
        Dim results = provider.CompileAssemblyFromDom(parameters, unit)
        ' CompilerResults.Errors also holds warnings, so only real errors skip copying the
        ' two dependent assemblies next to the output.
        If Not results.Errors.HasErrors Then
            ' The base assembly and the settings-window assembly are copied over any existing
            ' files in `targetPath`, because the generated class depends on both.
            Dim f As IO.FileInfo = New IO.FileInfo(GetType(AddinBase).Assembly.Location)

            f.CopyTo(IO.Path.Combine(targetPath, f.Name), True)

            f = New IO.FileInfo(GetType(AddinSettingsWindow).Assembly.Location)

            f.CopyTo(IO.Path.Combine(targetPath, f.Name), True)

        End If

        Return results

    End Function

End Class
