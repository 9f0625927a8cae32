Imports System.IO
Imports System.Windows.Input
Imports Microsoft.Practices.Unity
Imports Microsoft.Win32
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports LibraryApplication = SolbeLia.Library.Application
Imports SolbeLia.Library.Resources
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.SolidWorksAddin
Imports SolbeLia.ObveVik.SoveliaConnectorExtension
Imports SolbeLia.Security.Licenses
Imports SolbeLia.SolidWorks.AddIn
Imports SolidWorks.Interop.sldworks
Imports Xunit

' The add-in's settings, SolidWorks' add-in keys and the stand-in's revision are shared: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The ObveVik 6 add-in as SolidWorks loads it (the SolidWorks stand-in, ConnectToSW with cookie 1, idle time between
''' clicks), with the sample profile as the active profile in the settings.
''' </summary>
Public Class AddInJobsTests
    Implements IDisposable

    Private Const Cookie As Integer = 1
    Private Const GeneralSettingsKey As String = "Software\GarneRia Software\ObveVik 6\General"
    Private Const SoveliaExtensionKey As String = "Software\GarneRia Software\ObveVik 6\Extensions\SolbeLia.ObveVik.SoveliaConnectorExtension"
    Private Const ObveVikSecurityKey As String = "Software\Garneria Software\ObveVik\Security"

    Private ReadOnly _sampleProfile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Sample.cwpx")
    Private ReadOnly _previousProfile As Object
    Private ReadOnly _sw As New SldWorks()
    Private ReadOnly _addIn As New TestSwAddin()

    Public Sub New()
        SldWorks.StandInRevision = "32.1.0"
        Using key = Registry.CurrentUser.CreateSubKey(GeneralSettingsKey)
            _previousProfile = key.GetValue("ActiveProfile")
            key.SetValue("ActiveProfile", _sampleProfile)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _addIn.SolidWorks IsNot Nothing Then _addIn.DisconnectFromSW()
        Using key = Registry.CurrentUser.CreateSubKey(GeneralSettingsKey)
            If _previousProfile Is Nothing Then key.DeleteValue("ActiveProfile", False) Else key.SetValue("ActiveProfile", _previousProfile)
        End Using
    End Sub

    ''' <summary>Connects the add-in and lets SolidWorks go idle until the application's queued tasks have run.</summary>
    Private Function Connect() As SolbeLia.ObveVik.Application
        ' SolidWorks knows the add-in object by the class id it was registered under.
        _sw.RegisterAddInObject(GetType(SwAddin).GUID.ToString("B"), _addIn)
        Assert.True(_addIn.ConnectToSW(_sw, Cookie), _addIn.Failure?.ToString())
        Idle()
        Return _addIn.Application
    End Function

    Private Sub Idle()
        For i = 1 To 20
            _sw.RaiseIdle()
            Threading.Thread.Sleep(50)
        Next
    End Sub

    ''' <summary>
    ''' Job 1: SolidWorks loads the add-in; it puts its help menu into SolidWorks, creates the application in its home
    ''' mode, loads the active profile of the settings, and checks out its licence, which the licence server refuses.
    ''' </summary>
    <Fact>
    Public Sub LoadsWithTheActiveProfileAndARefusedLicence()
        Dim app = Connect()

        Assert.Null(_addIn.Failure)
        Assert.Contains(_sw.GetAddinCommands(Cookie), Function(c) c.Item3 = "MainUserInterface_SolidWorksHelpMenu_ShowHelpCommand_Invoke")
        Assert.IsType(Of HomeMode)(app.ActiveMode)
        Assert.Equal(_sampleProfile, app.Profile.FullPath)
        Assert.Equal(_sampleProfile, _addIn.GetActiveProfileName())
        Assert.False(app.License.IsValid)
    End Sub

    ''' <summary>
    ''' Job 2: SolidWorks asks the enable callback of a command before it runs its callback; the add-in answers both by
    ''' the names it registered (the profile's user-defined mode and custom action as UserDefinedMode_0 and CustomCommand_0);
    ''' Options and Home switch the mode, the user-defined mode and the custom command stay off with the licence refused,
    ''' and a mode leaves home mode only where the add-in lets it (CanActivateMode).
    ''' </summary>
    <Fact>
    Public Sub AnswersItsMenuCallbacksByNameAndGatesTheModes()
        Dim app = Connect()
        Dim callbacks = _sw.GetAddinCallbackObject(Cookie)

        Assert.Equal(CInt(CommandItemState.Enabled), CInt(CallByName(callbacks, "MainUserInterface_SolidWorksHelpMenu_ShowAboutDialogCommand_Enable", CallType.Method)))
        Assert.Throws(Of CallbackMethodNotRegisteredException)(Sub() _addIn.UserDefinedMode_20_Invoke())

        CallByName(callbacks, "Modes_OptionsMode_Invoke", CallType.Method)
        Assert.IsType(Of OptionsMode)(app.ActiveMode)
        Assert.Equal(CInt(CommandItemState.DeselectedAndDisabled), _addIn.UserDefinedMode_0_Enable())
        Assert.Equal(CInt(CommandItemState.DeselectedAndDisabled), _addIn.CustomCommand_0_Enable())
        _addIn.UserDefinedMode_0_Invoke()
        Assert.IsType(Of OptionsMode)(app.ActiveMode)
        _addIn.Modes_HomeMode_Invoke()
        Assert.IsType(Of HomeMode)(app.ActiveMode)

        Dim options = app.AvailableModes.Single(Function(d) d.ModeType Is GetType(OptionsMode))
        Assert.True(app.CanActivateMode(options))
        Assert.False(app.CanActivateMode(Nothing))
    End Sub

    ''' <summary>
    ''' Job 3: when SolidWorks opens its own Save As command (RunCommand raises CommandOpenPreNotify), the add-in leaves
    ''' the mode it is in for home mode; a command it ignores (1625) and any command while document events are ignored
    ''' leave the mode as it is.
    ''' </summary>
    <Fact>
    Public Sub ReturnsToHomeModeWhenSolidWorksOpensSaveAs()
        Dim app = Connect()
        Dim part = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".sldprt")
        File.WriteAllText(part, String.Empty)
        Try
            Dim doc = _sw.OpenDoc6(part, 1, 0, String.Empty, 0, 0)
            app.ActivateMode(app.AvailableModes.Single(Function(d) d.ModeType Is GetType(OptionsMode)))
            Assert.IsType(Of OptionsMode)(app.ActiveMode)

            doc.Extension.RunCommand(1625, String.Empty)
            Assert.IsType(Of OptionsMode)(app.ActiveMode)
            app.IgnoreDocumentEvents = True
            doc.Extension.RunCommand(620, String.Empty)
            Assert.IsType(Of OptionsMode)(app.ActiveMode)

            app.IgnoreDocumentEvents = False
            doc.Extension.RunCommand(620, String.Empty)
            Assert.IsType(Of HomeMode)(app.ActiveMode)
        Finally
            File.Delete(part)
        End Try
    End Sub

    ''' <summary>
    ''' Job 4: the Profile Editor reaches the running add-in through IObveVikAddIn, asking SolidWorks for it by the class id
    ''' the editor names (010, which 075's start uses): it loads another profile, and reloads the active
    ''' one from its file after saving it.
    ''' </summary>
    <Fact>
    Public Sub LoadsAndReloadsAProfileForTheProfileEditor()
        Dim app = Connect()
        Dim copy = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".cwpx")
        File.Copy(_sampleProfile, copy)
        Try
            Dim editorsView = DirectCast(_sw.GetAddInObject(SolbeLia.ObveVik.ProfileEditor.ProfileEditor.c_obveVikClassName), IObveVikAddIn)
            editorsView.LoadProfile(copy)
            Idle()
            Assert.Equal(copy, app.Profile.FullPath)
            Assert.Equal(copy, editorsView.GetActiveProfileName())

            Dim loaded = app.Profile
            editorsView.ReloadProfile()
            Idle()
            Assert.NotSame(loaded, app.Profile)
            Assert.Equal(copy, app.Profile.FullPath)
        Finally
            File.Delete(copy)
        End Try
    End Sub

    ''' <summary>
    ''' The copy and export modes ([L10] jobs 4, 5) of the modes assembly beside the add-in: the add-in's mode factory
    ''' finds the assembly by its ModeAssemblyAttribute and offers them; export mode activates and reads the document
    ''' contexts the application registered in the program's container.
    ''' </summary>
    <Fact>
    Public Sub OffersTheCopyAndExportModesOfTheModesAssemblyBesideIt()
        Dim app = Connect()

        Assert.Contains(app.AvailableModes, Function(d) d.ModeType Is GetType(CopyMode))
        app.ActivateMode(app.AvailableModes.Single(Function(d) d.ModeType Is GetType(ExportMode)))

        Dim mode = Assert.IsType(Of ExportMode)(app.ActiveMode)
        Assert.Same(_addIn.GetService(Of IDocumentContextService)(), mode.DocumentContextService)
    End Sub

    ''' <summary>
    ''' [L11] job 6 through the add-in's extension loading: the Sovelia Connector extension, enabled under ObveVik's
    ''' extension key and lying beside the add-in, is created as the add-in starts and its mode joins the available modes.
    ''' Under Mono the start stops at the extension's notice of the first mode change, and each mode change after it, once
    ''' the mode is active: the notice's toast goes through WPF (Application.Current, DispatcherOperation(Of T)), which
    ''' Mono lacks. The licence stand-ins refuse the extension's licence, so its mode shows the licence error; behind that
    ''' check (Connect, as a licensed activation does) the user logs in to the Sovelia stand-in.
    ''' </summary>
    <Fact>
    Public Sub LoadsTheSoveliaExtensionWhoseModeLogsInToThePlmSystem()
        Using server As New SoveliaStandIn(), key = Registry.CurrentUser.CreateSubKey(SoveliaExtensionKey)
            key.SetValue("IsEnabled", 1, RegistryValueKind.DWord)
            server.Users("designer") = "s3cret"
            Try
                Assert.False(_addIn.ConnectToSW(_sw, Cookie))
                Assert.True(_addIn.Failure.ToString().Contains("NotificationsPresenter.Notify"), _addIn.Failure.ToString())
                Dim app = _addIn.Application
                Dim extension = Assert.IsType(Of SoveliaConnectorExtension)(app.Extensions.Single())
                Dim section As New SoveliaConnectorModeSection With {.BaseAddress = server.Address, .CacheFolder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))}
                Dim notice = Record.Exception(Sub() app.ActivateMode(extension.GetImplementedModes()(GetType(SoveliaConnectorModeSection)), New Object() {section}))
                Assert.Contains("NotificationsPresenter.Notify", notice.StackTrace)

                Dim mode = Assert.IsType(Of SoveliaConnectorMode)(app.ActiveMode)
                Assert.IsType(Of LicenseException)(Assert.IsType(Of SoftwareErrorPresenter)(mode.Presenter).Exception)
                mode.Connect()
                Dim login = Assert.IsType(Of LoginPresenter)(mode.Presenter)
                login.Username = "designer"
                login.Password = "s3cret"
                login.LoginCommand.Execute(Nothing)
                Assert.IsType(Of CreateNewItemPresenter)(mode.Presenter)
            Finally
                Registry.CurrentUser.DeleteSubKeyTree(SoveliaExtensionKey, False)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' The application shows itself in a task pane of SolidWorks, which holds the add-in's element host;
    ''' the root view shows the active mode's view through the view factory it finds in the container, the add-in's.
    ''' Under Mono the WPF views themselves don't load, so the host shows none.
    ''' </summary>
    <Fact>
    Public Sub ShowsItselfInASolidWorksTaskPane()
        Dim app = Connect()

        Dim pane = Assert.IsType(Of TaskPaneUserInterface)(app.MainUserInterface)
        Assert.IsType(Of SolbeLia.Forms.Controls.ElementHost2)(pane.TaskPaneView.GetControl())
        Assert.Same(_addIn.GetService(Of IViewFactory)(), SolbeLia.EnterpriseLibrary.Unity.CurrentContainer.Resolve(Of IViewFactory)())
    End Sub

    ''' <summary>
    ''' The Activation command opens the activation mode; its texts come from the string file beside the
    ''' add-in, which the application also puts in the container for the views and rules.
    ''' </summary>
    <Fact>
    Public Sub ActivationCommandOpensTheActivationModeWithTheStringsBesideTheAddIn()
        Dim app = Connect()

        _addIn.Modes_ActivationMode_Invoke()

        Assert.Null(_addIn.Failure)
        Assert.IsType(Of LibraryApplication.ActivationMode)(app.ActiveMode)
        Dim strings = Assert.IsType(Of StringResource)(SolbeLia.EnterpriseLibrary.Unity.CurrentContainer.Resolve(Of ITranslationProvider)())
        Assert.Same(app.GetService(Of ITranslationProvider)(), strings)
        Assert.StartsWith(Path.GetDirectoryName(GetType(SwAddin).Assembly.Location), strings.FileName)
        Assert.True(File.Exists(strings.FileName))
    End Sub

    ''' <summary>
    ''' The programs the add-in starts are beside it: Edit profile is on (ProfileEditor.exe), and the
    ''' licence activator that the ObveVik activation provider (057) runs answers (refused at the activation address of the
    ''' settings, 127.0.0.1) instead of not being found.
    ''' </summary>
    <Fact>
    Public Sub TheProgramsItStartsAreBesideIt()
        Connect()

        Assert.Equal(CInt(CommandItemState.Enabled), _addIn.MainUserInterface_SolidWorksAddinMenu_EditProfileCommand_Enable())

        Dim licenses = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(licenses)
        Try
            Using key = Registry.CurrentUser.CreateSubKey(ObveVikSecurityKey)
                key.SetValue("LicenseFileDirectoryName", licenses)
                key.SetValue("ActivationServerUrl", "http://127.0.0.1:9/")
                key.SetValue("ActivationKey", "ABCD-EFGH")
            End Using
            Dim result = New SolbeLia.Security.RlmProvider().ActivateSingle()

            Assert.False(result.Valid)
            Assert.Contains("Connection refused", result.Message)
        Finally
            Registry.CurrentUser.DeleteSubKeyTree(ObveVikSecurityKey, False)
            Directory.Delete(licenses, True)
        End Try
    End Sub

    ''' <summary>
    ''' Save with new number while no profile is loaded does what it does with nothing to save: nothing.
    ''' </summary>
    <Fact>
    Public Sub SaveWithNewNumberWithoutAProfileDoesNothing()
        Using key = Registry.CurrentUser.CreateSubKey(GeneralSettingsKey)
            key.DeleteValue("ActiveProfile", False)
        End Using
        Dim app = Connect()
        Assert.Null(app.Profile.Root)
        Assert.Equal(CInt(CommandItemState.Enabled), _addIn.MainUserInterface_SolidWorksAddinMenu_SaveWithNewNumberCommand_Enable())

        _addIn.MainUserInterface_SolidWorksAddinMenu_SaveWithNewNumberCommand_Invoke()

        Assert.Null(_addIn.Failure)
        Assert.IsType(Of HomeMode)(app.ActiveMode)
    End Sub

    ''' <summary>
    ''' The activation mode offers the licence server's port test, on the host and port of the settings.
    ''' </summary>
    <Fact>
    Public Sub ActivationModeOffersTheLicenceServerPortTest()
        Dim app = Connect()
        app.Settings.LicenseManagerHostName = "127.0.0.1"
        app.Settings.LicenseManagerPort = 5053

        _addIn.Modes_ActivationMode_Invoke()

        Dim modePresenter = DirectCast(app.ActiveMode.Presenter, LibraryApplication.ActivationModePresenter)
        Dim portTest = DirectCast(modePresenter.ActivationManager, LibraryApplication.ActivationManagerPresenter).PortConfigurationTest
        Assert.Equal("127.0.0.1", portTest.Host)
        Assert.Equal("5053", portTest.Ports)
        Assert.True(DirectCast(portTest.TestConnectionCommand, ICommand).CanExecute(Nothing))
    End Sub

    ''' <summary>
    ''' Leaving the activation mode keeps its settings under the product ObveVik is licensed as; the
    ''' add-in returns home and unloads.
    ''' </summary>
    <Fact>
    Public Sub LeavingTheActivationModeKeepsItsSettingsAndGoesHome()
        Dim app = Connect()
        _addIn.Modes_ActivationMode_Invoke()

        _addIn.Modes_HomeMode_Invoke()

        Assert.Null(_addIn.Failure)
        Assert.IsType(Of HomeMode)(app.ActiveMode)
        Assert.True(_addIn.DisconnectFromSW())
    End Sub

    ''' <summary>
    ''' Help is on and opens the online help, unless the settings turn it off: then the help file beside
    ''' the add-in, which is not in the repository.
    ''' </summary>
    <Fact>
    Public Sub HelpOpensTheOnlineHelpOrTheHelpFile()
        Dim app = Connect()

        Assert.Equal(CInt(CommandItemState.Enabled), _addIn.MainUserInterface_SolidWorksHelpMenu_ShowHelpCommand_Enable())
        Assert.Equal("https://help.vendor.example/cw/index.html?", app.HelpFileName)
        app.Settings.UseOnlineHelp = False
        Assert.Equal(Path.Combine(Path.GetDirectoryName(GetType(SolbeLia.ObveVik.Application).Assembly.Location), "Documentation\ObveVik.chm"), app.HelpFileName)
        Assert.False(app.CanShowHelp())
    End Sub

    ''' <summary>
    ''' Job 7: SolidWorks unloads the add-in: its commands leave SolidWorks and the application ends.
    ''' </summary>
    <Fact>
    Public Sub UnloadingTakesItsCommandsAwayAndEndsTheApplication()
        Connect()

        Assert.True(_addIn.DisconnectFromSW())

        Assert.Empty(_sw.GetAddinCommands(Cookie))
        Assert.Null(_addIn.Application)
        Assert.Null(_addIn.Failure)
    End Sub

End Class

''' <summary>
''' The ObveVik 6 add-in as SolidWorks loads it, less the document feed it observes on the WPF dispatcher while it starts
''' (Mono's DispatcherSynchronizationContext is not implemented); its task pane hosts no view under Mono (WPF's views don't
''' load); a failure is kept instead of shown in a message box.
''' </summary>
Public Class TestSwAddin
    Inherits SwAddin

    Private _initializing As Boolean

    Public Property Failure As Exception

    Protected Overrides Sub HandleException(ex As Exception)
        Failure = ex
    End Sub

    Public Overrides Sub InitializeServices()
        _initializing = True
        Try
            MyBase.InitializeServices()
        Finally
            _initializing = False
        End Try
    End Sub

    Public Overrides Function GetService(Of T As Class)() As T
        If _initializing AndAlso GetType(T) Is GetType(IDocumentContextService) Then Return Nothing
        Return MyBase.GetService(Of T)()
    End Function

End Class
