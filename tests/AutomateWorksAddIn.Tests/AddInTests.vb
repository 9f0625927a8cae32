Imports Microsoft.Win32
Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.SolidWorks.AddIn
Imports SolidWorks.Interop.sldworks
Imports Xunit

' The tests share the SolidWorks stand-in's revision and the usage recorder: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class AddInTests

    Private Const Cookie As Integer = 1

    Public Sub New()
        ' The usage recorder sends the session to the server its settings name: here 127.0.0.1.
        Using key = Registry.CurrentUser.CreateSubKey("Software\GarneRia Software\AutomateWorks 6\UsageRecorder")
            key.SetValue("UsageServerUri", "http://127.0.0.1:9/")
        End Using
        SldWorks.StandInRevision = "32.1.0"
    End Sub

    ''' <summary>
    ''' SolidWorks loads the add-in: it starts in its home mode with the CAD services around this SolidWorks session and
    ''' runs steps in this session, puts its help menu into SolidWorks' menus, answers SolidWorks' enable and click callbacks by name, and takes
    ''' its menus away again when it is unloaded.
    ''' </summary>
    <Fact>
    Public Sub ConnectsToSolidWorksAndAnswersItsMenusUntilUnloaded()
        Dim sw As New SldWorks()
        Dim addIn As New TestSwAddin()

        Assert.True(addIn.ConnectToSW(sw, Cookie), addIn.Failure?.ToString())

        Dim application = DirectCast(addIn.Application, AutomateWorksApplication)
        Assert.IsType(Of AutomateWorksHomeMode)(application.ActiveMode)
        Assert.NotNull(addIn.GetService(Of IDocumentContextService)().GetContext(DocumentContextType.CadSession))
        Assert.Empty(addIn.GetService(Of IMaterialDatabaseService)().GetDatabases())
        ' Inside SolidWorks the add-in runs a configurator's steps itself, not through its own RPC service.
        Assert.IsType(Of LocalCommandEngine)(application.CreateEngine(Nothing))

        Dim callbacks = sw.GetAddinCallbackObject(Cookie)
        Dim commands = sw.GetAddinCommands(Cookie)
        Assert.Contains(commands, Function(c) c.Item1 = "MainUserInterface.SolidWorksHelpMenu" AndAlso c.Item3 = "MainUserInterface_SolidWorksHelpMenu_ShowAboutDialogCommand_Invoke")
        Dim help = commands.Single(Function(c) c.Item3 = "MainUserInterface_SolidWorksHelpMenu_ShowHelpCommand_Invoke")
        Assert.Equal(CInt(CommandItemState.Enabled), CInt(CallByName(callbacks, help.Item4, CallType.Method)))
        CallByName(callbacks, help.Item3, CallType.Method)
        Assert.Null(addIn.Failure)

        Assert.True(addIn.DisconnectFromSW())
        Assert.Empty(sw.GetAddinCommands(Cookie))
        Assert.Null(addIn.Application)
    End Sub

    ''' <summary>
    ''' What the task pane's markup (WPF, not run here) binds: the active mode's presenter, which its view converter turns
    ''' into the mode's view through the view factory it finds in the container, the add-in's own.
    ''' </summary>
    <Fact>
    Public Sub TaskPaneFindsTheActiveModesPresenterAndTheAddInsViewFactory()
        Dim addIn As New TestSwAddin()
        Assert.True(addIn.ConnectToSW(New SldWorks(), Cookie), addIn.Failure?.ToString())

        Dim application = DirectCast(addIn.Application, AutomateWorksApplication)
        Assert.Same(application.ActiveMode.Presenter, application.Presenter.ActiveModePresenter)
        Assert.Same(addIn.GetService(Of IViewFactory)(), Microsoft.Practices.Unity.UnityContainerExtensions.Resolve(Of IViewFactory)(SolbeLia.EnterpriseLibrary.Unity.CurrentContainer))
        Assert.True(addIn.DisconnectFromSW())
    End Sub

    ''' <summary>
    ''' A SolidWorks older than 2011 (revision 19) is refused: the add-in reports it, creates no application and puts
    ''' nothing into SolidWorks' menus.
    ''' </summary>
    <Fact>
    Public Sub OlderSolidWorksIsRefused()
        SldWorks.StandInRevision = "18.5.0"
        Dim sw As New SldWorks()
        Dim addIn As New TestSwAddin()

        Assert.False(addIn.ConnectToSW(sw, Cookie))

        Dim refusal = Assert.IsType(Of IncompatibilityException)(addIn.Failure)
        Assert.Contains("18.5", refusal.Message)
        Assert.Null(addIn.Application)
        Assert.Empty(sw.GetAddinCommands(Cookie))
    End Sub

End Class
