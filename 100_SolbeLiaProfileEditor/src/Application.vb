' Builds the profile editor's application object on top of ApplicationBase: it creates its own
' services, settings and main window, resolves services by type, copies sample documents into the
' user's Documents folder, and wires up usage recording and exception reporting.
' InitializeServices must run before GetService can return the data cache, help, sequencer or undo
' services. TerminateServices later disposes the data cache. Settings come from the registry in
' CreateSettings, with default sizes filled in, and are written back in TerminateApplication.
' Shared members start and end two usage sessions and send exceptions from the current AppDomain
' to the usage recorder.
Imports SolbeLia.ObveVik
Imports SolbeLia.Library.Settings
Imports SolbeLia.Library.Application
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security
Imports System.Reflection
Imports SolbeLia.Library
Imports System.IO
Imports System.Text
Imports System.Windows
Imports Microsoft.Win32

Partial Public Class Application
    Inherits ApplicationBase

    Private _hideUpdates As Boolean = False

#Region "  Constructor  "

    ''' <summary>
    ''' Runs once, before the type is first used, and hooks two SelectedSectionProperty callbacks.
    ''' Creating a section reports the new section's type name to the usage presenter, and following
    ''' a reference reports the target section's type name.
    ''' </summary>
    Shared Sub New()
        SelectedSectionProperty.LogOnNewSectionCreated =
            Sub(s As CreateNewSection)
                UsageProxy.ProfileEditor.SelectedSectionPresenter.CreateNew(s.NewSectionType.Name)
            End Sub
        SelectedSectionProperty.LogGotoReferencedSection =
            Sub(s As ProfileSection)
                UsageProxy.ProfileEditor.SelectedSectionPresenter.Goto(s.TypeName)
            End Sub
    End Sub

    ''' <summary>
    ''' Registers this instance with SettingsProvider so that settings code can reach the
    ''' application. The current thread is named only when it has no name yet, so a name already
    ''' given by the host is kept.
    ''' </summary>
    Public Sub New(host As IApplicationHost)
        MyBase.New(host)
        SettingsProvider.Application = Me
        If String.IsNullOrEmpty(System.Threading.Thread.CurrentThread.Name) Then
            System.Threading.Thread.CurrentThread.Name = "ProfileEditor Application Thread"
        End If
    End Sub

#End Region

    Public Overrides ReadOnly Property ExtensionRegistryKey As String
        Get
            Return "Software\GarneRia Software\ObveVik 6\Extensions"
        End Get
    End Property

    Public ReadOnly Property ApplicationSettings As RegistrySettings
        Get
            ' Throws InvalidCastException if Settings is not a RegistrySettings; CreateSettings
            ' below always returns one.
            Return CType(Me.Settings, RegistrySettings)
        End Get
    End Property

    Public Property HideUpdates As Boolean
        Get
            Return _hideUpdates
        End Get
        Set(value As Boolean)
            _hideUpdates = value
        End Set
    End Property

    ''' <summary>
    ''' Built from the folder of the assembly that defines the runtime type, not from the working
    ''' directory. It is passed to HelpService in InitializeServices.
    ''' </summary>
    Public Overrides ReadOnly Property HelpFileName As String
        Get
            Return Path.GetDirectoryName(Me.GetType().Assembly.Location) _
                     + "\Documentation\ObveVik.chm"
        End Get
    End Property

    Public Overrides ReadOnly Property ReleaseNotesFileName As String
        Get
            Return "Documentation\ProfileEditorReleaseNotes.pdf"
        End Get
    End Property

    Public Overrides ReadOnly Property StringResourcePath As String
        Get
            Return "Resources\ProfileEditorStrings.xml"
        End Get
    End Property

    ''' <summary>
    ''' These services are created in InitializeServices and stay Nothing until then. _themeState
    ''' holds the current theme record and is replaced in RecordThemeChange and disposed on
    ''' termination.
    ''' </summary>
    Private _dataCacheSource As ProfileEditorDataCacheSource
    Private _undoManager As UndoManager
    Private _helpService As IHelpService
    Private _sequencerFactory As ApplicationSequencerFactory
    Private _themeState As IDisposable
    Public ReadOnly Property UndoManager As UndoManager
        Get
            Return _undoManager
        End Get
    End Property
    Public ReadOnly Property HelpService As IHelpService
        Get
            Return _helpService
        End Get
    End Property
    Public ReadOnly Property SequencerFactory As ApplicationSequencerFactory
        Get
            Return _sequencerFactory
        End Get
    End Property

    Protected Overrides ReadOnly Property ApplicationName As String
        Get
            Return My.Application.Info.ProductName
        End Get
    End Property

#Region "  Application Lifetime Methods  "
    ''' <summary>
    ''' Sample documents are copied before the base services start, and this class's own services
    ''' are built after them.
    ''' </summary>
    Public Overrides Sub InitializeServices()
        Me.InitializeSampleDocuments()
        MyBase.InitializeServices()
        _dataCacheSource = New ProfileEditorDataCacheSource()

        Dim onlineLink As String = "https://help.vendor.example/cw/index.html?"
        Dim defValue As String = True.ToString(Globalization.CultureInfo.InvariantCulture)
        ' GetValue returns defValue when the value is missing but Nothing when the key itself is
        ' missing. Boolean.TryParse sets its result to False on failure, so the initial True does
        ' not survive bad input. Example: a missing value gives "True", so online help is on;
        ' "yes" or a missing key gives False.
        Dim registryHelpSetting As String = My.Computer.Registry.GetValue(
                                              "HKEY_CURRENT_USER\Software\GarneRia Software\ObveVik 6\General",
                                              "UseOnlineHelp", defValue)
        Dim enableOnlineHelp As Boolean = True
        Boolean.TryParse(registryHelpSetting, enableOnlineHelp)
        _helpService = New HelpService(Me.HelpFileName, onlineLink, enableOnlineHelp)
        _sequencerFactory = New ApplicationSequencerFactory(Me)
        ' The factory needs Initialize right after construction, before anything can request it
        ' through GetService.
        _sequencerFactory.Initialize()
        _undoManager = New UndoManager(Me)
    End Sub


    Overrides Function GetService(Of T)() As T
        ' Me, then the own services in this order, are matched first, and the first one assignable
        ' to T wins. A request for a type the application itself implements returns the
        ' application. Services not made yet are skipped.
        For Each service In New Object() {Me, _dataCacheSource, _helpService, _sequencerFactory, _undoManager}
            If service IsNot Nothing AndAlso GetType(T).IsAssignableFrom(service.GetType()) Then Return CType(service, T)
        Next
        ' If nothing matches and there is no active mode, the default of T is returned. Otherwise
        ' the IServiceContainer.GetService method is closed over T through reflection and invoked
        ' on the active mode, so mode-specific services are found last.
        Dim appService As T = MyBase.GetService(Of T)()
        If appService Is Nothing Then
            If Me.ActiveMode Is Nothing Then
                Return Nothing
            End If
            Return CType(GetType(Global.SolbeLia.Interfaces.Application.IServiceContainer).GetMethod("GetService").MakeGenericMethod(GetType(T)).Invoke(Me.ActiveMode, Nothing), T)
        End If
        Return appService
    End Function

    Public Overrides Sub InitializeApplication()
        Trace.TraceInformation("Initializing ProfileEditor Application...",
                               Me.GetType().Name)
        MyBase.InitializeApplication()
        ' SendUsage is an Async Sub, so the upload starts without being awaited and initialization
        ' returns at once.
        SendUsage()
    End Sub

    Protected Overrides ReadOnly Property AssemblyInfo As ApplicationServices.AssemblyInfo
        Get
            Return My.Application.Info
        End Get
    End Property

    Protected Overrides Function CreatePresenter() As SolbeLia.Interfaces.Application.IApplicationPresenter
        Return New ApplicationPresenter(Me)
    End Function

    Protected Overrides Function CreateMainUserInterface() As IUserInterface
        ' Theme state is refreshed before the base builds the window, so it matches Settings.Theme
        ' when the UI appears.
        RecordThemeChange()
        Dim mainView As IUserInterface = MyBase.CreateMainUserInterface
        If mainView IsNot Nothing Then
            mainView.IconResourceKey = "MainUserInterfaceIcon"
            mainView.ToolTip = "ProfileEditor"
            mainView.IconResourceKey = "Ikoni_16x18px_whitemask"
        End If
        Return mainView
    End Function

    ''' <summary>
    ''' Any earlier theme state is disposed first, so at most one is alive. "Classic" and "Light"
    ''' both record the light theme. Any other value, including Nothing, leaves _themeState as
    ''' Nothing.
    ''' </summary>
    Private Sub RecordThemeChange()
        If _themeState IsNot Nothing Then
            _themeState.Dispose()
            _themeState = Nothing
        End If
        Select Case Settings.Theme
            Case "Classic"
                _themeState = New UsageProxy.ProfileEditor.LightTheme()
            Case "Dark"
                _themeState = New UsageProxy.ProfileEditor.DarkTheme()
            Case "Light"
                _themeState = New UsageProxy.ProfileEditor.LightTheme()
        End Select
    End Sub

    Protected Overrides Function ResolveAvailableModes() As IApplicationModeDescriptor()
        ' Requires GetService to find an IApplicationModeFactory, either among the base services
        ' or in the active mode.
        Return Me.GetService(Of IApplicationModeFactory)().GetAvailableModes()
    End Function

    ''' <summary>
    ''' A stored zero is treated as "not set". On a first run with no registry values, the window
    ''' gets 800 by 640 and the explorer width is 280. Nonzero stored values are kept as they are.
    ''' </summary>
    Public Overrides Function CreateSettings() As IApplicationSettings
        Dim pe_settings As New RegistrySettings
        With pe_settings
            .RegistryKeyName = "Software\GarneRia Software\ProfileEditor"
            .ReadFromRegistry()
            If .MainUserInterfaceWidth = 0 Then .MainUserInterfaceWidth = 800
            If .MainUserInterfaceHeight = 0 Then .MainUserInterfaceHeight = 640
            If .ProfileExplorerWidth = 0 Then .ProfileExplorerWidth = 280
        End With
        Return pe_settings
    End Function

    ''' <summary>
    ''' Only the subfolders of the Documents folder next to the assembly are copied, not files lying
    ''' at its top level. Nothing happens unless both that folder and the user's Documents folder
    ''' exist.
    ''' </summary>
    Public Sub InitializeSampleDocuments()
        Dim directory As New DirectoryInfo(Path.GetDirectoryName(Me.GetType.Assembly.Location) & "\Documents")
        If directory.Exists Then
            Dim userPath As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            Dim userDirectory As New DirectoryInfo(userPath)
            If userDirectory.Exists Then
                For Each dir As DirectoryInfo In directory.GetDirectories
                    CopyDirectory(dir, userDirectory)
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Mirrors the tree recursively, creating missing folders. It copies only files that are absent
    ''' at the target, so files the user has changed are never overwritten on later starts.
    ''' </summary>
    Private Sub CopyDirectory(ByVal source As DirectoryInfo,
                              ByVal target As DirectoryInfo)
        Dim targetSubDirectory As New DirectoryInfo(target.FullName & "\" & source.Name)
        If Not targetSubDirectory.Exists Then
            targetSubDirectory.Create()
        End If
        For Each fileInfo As FileInfo In source.GetFiles
            Dim targetFile As String = targetSubDirectory.FullName & "\" & fileInfo.Name
            If Not File.Exists(targetFile) Then fileInfo.CopyTo(targetFile)
        Next
        For Each subDir As DirectoryInfo In source.GetDirectories
            CopyDirectory(subDir, targetSubDirectory)
        Next
    End Sub

    ''' <summary>
    ''' The base terminates first, then theme state is released and settings are saved. A save
    ''' failure is only logged, so shutdown continues.
    ''' </summary>
    Public Overrides Sub TerminateApplication()
        MyBase.TerminateApplication()
        Trace.TraceInformation("Terminating ProfileEditor Application...",
                               Me.GetType().Name)
        If _themeState IsNot Nothing Then
            _themeState.Dispose()
            _themeState = Nothing
        End If

        Try
            If Me.Settings IsNot Nothing Then
                CType(Me.Settings, RegistrySettings).WriteToRegistry()
            End If
        Catch ex As Exception
            Trace.TraceError("Failed to save settings and/or strings: " & ex.Message,
                             Me.GetType().Name)
        End Try
    End Sub

    Public Function GetObveVikTheme() As String
        Dim key As String = "Theme"
        ' Returns Nothing when the key does not exist. When the key exists but has no Theme value,
        ' GetValue also yields Nothing. The key is closed after the read.
        Dim cwKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\GarneRia Software\ObveVik 6\UserInterface")
        If cwKey Is Nothing Then
            Return Nothing
        End If
        Dim value As String = CType(cwKey.GetValue(key), String)
        cwKey.Close()
        Return value
    End Function

    ''' <summary>
    ''' Assumes InitializeServices ran; otherwise _dataCacheSource is Nothing here.
    ''' </summary>
    Public Overrides Sub TerminateServices()
        MyBase.TerminateServices()
        _sequencerFactory = Nothing
        _dataCacheSource.Dispose()
    End Sub
#End Region

    Private Sub PerformUpdateCheck()
        ' The updater must sit next to the assembly. It is started with "/silent" and not waited
        ' on.
        Dim updateProgramPath As String = Path.GetDirectoryName(Me.GetType.Assembly.Location) & "\updater.exe"
        If File.Exists(updateProgramPath) Then
            Process.Start(New ProcessStartInfo(updateProgramPath, "/silent"))
        End If
    End Sub

#Region "  UserFriendlyException Handling  "
    Public Overrides Sub ShowExceptionDialog(ex As Exception, includeInnerExceptions As Boolean)
        ' Exceptions meant for the user are not counted as usage errors; every exception is still
        ' shown.
        If TypeOf ex IsNot UserFriendlyException Then
            UsageProxy.ProfileEditor.UsageRecorder.RecordException(ex)
        End If
        MyBase.ShowExceptionDialog(ex, includeInnerExceptions)
    End Sub
#End Region

    Public Sub ActivateProfileEditorMode(profileName As String)
        Dim mode = Me.AvailableModes.
            Where(Function(m) m.Key = "SolbeLia.ProfileEditor.ProfileEditorMode").
            Select(Function(m) m).FirstOrDefault()
        ActivateMode(mode, New Object() {profileName})
    End Sub

#Region "  Show unhandled Exception  "
    ''' <summary>
    ''' The base handler gets the first chance. The text is built before the dialog is tried, so the
    ''' fallback message box has it ready if the dialog itself throws. MyBase.ShowExceptionDialog is
    ''' called directly, so the override above does not record this exception. Setting Handled keeps
    ''' the dispatcher running.
    ''' </summary>
    Protected Overrides Sub DispatcherUnhandledException(
        sender As Object, e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs)
        MyBase.DispatcherUnhandledException(sender, e)
        If e.Handled = False Then
            Dim message As New StringBuilder
            message.AppendLine("Unhandled exception occured:")
            message.AppendLine(Me.TranslateExceptionMessage(e.Exception, True))
            message.AppendLine("Stack trace:")
            message.AppendLine(e.Exception.StackTrace)
            Try
                MyBase.ShowExceptionDialog(e.Exception, True)
            Catch ex As Exception
                'Present user with fallback message, since fancy message doasn't work.
                MessageBox.Show(message.ToString(), My.Application.Info.ProductName, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            e.Handled = True
        End If
    End Sub
#End Region

#Region "  UsageProxy  "
    Public Shared Sub InitializeUsageProxy()

        ' Assigning the WithEvents field subscribes _domain_UnhandledException to this domain's
        ' UnhandledException event.
        _domain = AppDomain.CurrentDomain
        ' Both recorders are given the same registry path and send their log lines to Trace.
        UsageProxy.ProfileEditor.UsageRecorder.Initialize(
            "Software\GarneRia Software\ObveVik Profile Editor\UsageRecorder",
            My.Application.Info)
        UsageProxy.ProfileEditor.UsageRecorder.WriteToLog =
            Sub(message)
                Trace.TraceInformation(message)
            End Sub
        SolbeLia.ObveVik.UsageProxy.ProfileFeatures.UsageRecorder.Initialize(
            "Software\GarneRia Software\ObveVik Profile Editor\UsageRecorder",
            My.Application.Info)
        SolbeLia.ObveVik.UsageProxy.ProfileFeatures.UsageRecorder.WriteToLog =
            Sub(message)
                Trace.TraceInformation(message)
            End Sub

        SelectedSectionPropertyUsageRecorderCallbacks.SectionSelected =
            Sub(section)
                UsageProxy.ProfileEditor.SelectedSectionPresenter.SectionSelected(section.Id)
            End Sub
        SelectedSectionPropertyUsageRecorderCallbacks.EditClicked =
            Sub(section)
                UsageProxy.ProfileEditor.SelectedSectionPresenter.Edit(section.Id)
            End Sub
        SelectedSectionPropertyUsageRecorderCallbacks.CreateNewClicked =
           Sub(t)
               UsageProxy.ProfileEditor.SelectedSectionPresenter.CreateNew(t.Name)
           End Sub

        ' The session name is the last dot-separated part of the assembly name; for example,
        ' "A.B.ProfileEditor" gives "ProfileEditor".
        UsageProxy.ProfileEditor.BeginSession(
            GetType(Application).Assembly.GetName().Name.Split("."c).Last(),
            My.Application.Info.Version, Nothing, Nothing)
        SolbeLia.ObveVik.UsageProxy.ProfileFeatures.BeginSession(
            GetType(Application).Assembly.GetName().Name.Split("."c).Last(),
            My.Application.Info.Version, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Ends the two sessions opened in InitializeUsageProxy, in the same order.
    ''' </summary>
    Public Shared Sub TerminateUsageProxy()
        UsageProxy.ProfileEditor.EndSession()
        SolbeLia.ObveVik.UsageProxy.ProfileFeatures.EndSession()
    End Sub

    Private Shared WithEvents _domain As AppDomain
    Private Shared Sub _domain_UnhandledException(sender As Object, e As UnhandledExceptionEventArgs) Handles _domain.UnhandledException
        UsageProxy.ProfileEditor.UsageRecorder.RecordException(CType(e.ExceptionObject, Exception))
    End Sub

#End Region

    ''' <summary>
    ''' As an Async Sub it cannot be awaited, so every failure is caught here and logged. Success is
    ''' traced only when the server call returns True.
    ''' </summary>
    Public Shared Async Sub SendUsage()
        Try
            Trace.TraceInformation("Sending usae data...",
                                   GetType(Application).Name)
            If (Await UsageProxy.ProfileEditor.UsageRecorder.SendUsageToServer()) Then
                Trace.TraceInformation("Sending usae data succeeded.",
                                       GetType(Application).Name)
            End If
        Catch ex As Exception
            Trace.TraceError("Failed to send usage data: {0}", ex.Message,
                             GetType(Application).Name)
        End Try
    End Sub

End Class
