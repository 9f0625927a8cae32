Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports Microsoft.Win32
Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

Public Class WorkerTests

    ''' <summary>
    ''' Stand-in for the AutomateWorks server on 127.0.0.1: it grants a token to ann/secret only,
    ''' tells who is logged in and takes jobs, answering each with a new id.
    ''' </summary>
    Private NotInheritable Class ServerStandIn
        Implements IDisposable

        Private ReadOnly _listener As New HttpListener()
        Public ReadOnly Property Address As String
        Public ReadOnly Property SubmittedJobs As New List(Of String)

        Public Sub New()
            Dim probe As New TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            Dim port = DirectCast(probe.LocalEndpoint, IPEndPoint).Port
            probe.Stop()
            Address = $"http://127.0.0.1:{port}/"
            _listener.Prefixes.Add(Address)
            _listener.Start()
            Threading.Tasks.Task.Run(AddressOf Serve)
        End Sub

        Private Sub Serve()
            While _listener.IsListening
                Dim context As HttpListenerContext
                Try
                    context = _listener.GetContext()
                Catch ex As HttpListenerException
                    Return
                End Try
                Dim body = New StreamReader(context.Request.InputStream).ReadToEnd()
                Dim authorized = context.Request.Headers("Authorization") = "JWT t1"
                Dim status = 200
                Dim reply As String
                Select Case context.Request.Url.AbsolutePath
                    Case "/api/token-auth/"
                        If body.Contains("""username"":""ann""") AndAlso body.Contains("""password"":""secret""") Then
                            reply = "{""token"":""t1""}"
                        Else
                            status = 400
                            reply = "{""non_field_errors"":[""Unable to log in with provided credentials.""]}"
                        End If
                    Case "/api/user/"
                        reply = If(authorized, "{""username"":""ann"",""first_name"":""Ann""}", "{}")
                    Case "/api/jobs/"
                        SyncLock SubmittedJobs
                            SubmittedJobs.Add(body)
                        End SyncLock
                        status = If(authorized, 201, 401)
                        reply = "{""id"":""7d1f3a52-2f43-4f38-9a43-0c2bb6b8e0a1"",""configurator"":{""name"":""job""},""status"":""queued""}"
                    Case Else
                        status = 404
                        reply = "{}"
                End Select
                Dim bytes = Encoding.UTF8.GetBytes(reply)
                context.Response.StatusCode = status
                context.Response.ContentType = "application/json"
                context.Response.OutputStream.Write(bytes, 0, bytes.Length)
                context.Response.Close()
            End While
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _listener.Close()
        End Sub
    End Class

    ''' <summary>
    ''' The worker program's start: its usage session, its settings pointing at the server.
    ''' </summary>
    Private Shared Function StartWorker(serverAddress As String) As WorkerApplication
        TestSetup.Initialize()
        Using key = Registry.CurrentUser.CreateSubKey(TestSetup.ProductKeyName & "\Worker")
            key.SetValue("AWServerUrl", serverAddress)
            key.SetValue("RememberCredentials", "False")
        End Using
        UsageProxy.AutomateWorksWorker.UsageRecorder.Initialize(TestSetup.ProductKeyName & "\UsageRecorder", New ApplicationServices.AssemblyInfo(GetType(WorkerApplication).Assembly))
        UsageProxy.AutomateWorksWorker.BeginSession("WorkerApplication", New Version(6, 0), "Standalone", String.Empty)
        Return TestHost.Start(Of WorkerApplication)(ApplicationHostType.Standalone)
    End Function

    ''' <summary>
    ''' The worker logs in to the server, then creates a job from the configurator's input fields (its
    ''' named cells) and submits it; the server's job is shown.
    ''' </summary>
    <Fact>
    Public Sub WorkerLogsInAndSubmitsAJobFromTheInputFields()
        Dim folder = TestSetup.NewFolder()
        Dim excel As New Excel.Application()
        Dim workbook = excel.Workbooks.Add()
        Dim sheet = DirectCast(workbook.Worksheets(1), Excel.Worksheet)
        sheet.Range("B2").Value = 20
        sheet.Range("B2").Name = "Width"
        workbook.SaveAs(Path.Combine(folder, "job.xlsx"))
        Using server As New ServerStandIn()
            Dim application = StartWorker(server.Address)
            application.ActivateLoginMode()

            Assert.True(DirectCast(application.ActiveMode, LoginMode).Login("ann", Encryption.ToSecureString("secret")))
            Assert.IsType(Of WorkerHomeMode)(application.ActiveMode)

            application.ConfiguratorFileName = Path.Combine(folder, "job.xlsx")
            application.ActivateMode(GetType(CreateJobMode))
            Dim createJob = DirectCast(application.ActiveMode.Presenter, CreateJobModePresenter)
            Assert.Equal(20.0, createJob.InputFieldValues.Single(Function(field) field.Key = "Width").Value)
            DirectCast(createJob.SubmitJobCommand, Windows.Input.ICommand).Execute(Nothing)

            Assert.Equal(New Guid("7d1f3a52-2f43-4f38-9a43-0c2bb6b8e0a1"), createJob.Job.Id)
            Dim submitted = server.SubmittedJobs.Single()
            Assert.Contains("Width", submitted)
            Assert.Contains("20", submitted)
            application.TerminateApplication()
        End Using
    End Sub

    ''' <summary>
    ''' The Excel add-in's Submit Job button starts the worker with "-Mode SubmitJob": it opens the job of the active
    ''' workbook, with the workbook's input fields.
    ''' </summary>
    <Fact>
    Public Sub SubmitJobCommandLineOpensTheJobOfTheActiveWorkbook()
        TestSetup.Initialize()
        TestSetup.RunningExcel = New Excel.Application()
        Dim sheet = DirectCast(TestSetup.RunningExcel.Workbooks.Add().Worksheets(1), Excel.Worksheet)
        sheet.Range("B2").Value = 20
        sheet.Range("B2").Name = "Width"
        Dim application = StartWorker("http://127.0.0.1:9/")

        application.ExecuteCommand("-Mode SubmitJob")

        Assert.IsType(Of CreateJobMode)(application.ActiveMode)
        Assert.Equal(20.0, DirectCast(application.ActiveMode.Presenter, CreateJobModePresenter).InputFieldValues.Single(Function(field) field.Key = "Width").Value)
        application.TerminateApplication()
        TestSetup.RunningExcel = Nothing
    End Sub

    ''' <summary>
    ''' The worker program's services (its host's, as WorkerApplication.exe starts them before its window) keep the
    ''' add-ins that load with SolidWorks off while the worker runs, as its DisableAddins setting says, and turn the same
    ''' ones on again when they end.
    ''' </summary>
    <Fact>
    Public Sub WorkerKeepsStartupAddinsOffWhileItRuns()
        TestSetup.Initialize()
        Dim addin = Guid.NewGuid().ToString("B")
        Using startup = Registry.CurrentUser.CreateSubKey("Software\SolidWorks\AddInsStartup")
            startup.CreateSubKey(addin).SetValue(String.Empty, 1, RegistryValueKind.DWord)
        End Using
        Using general = Registry.CurrentUser.CreateSubKey(TestSetup.ProductKeyName & "\General")
            general.SetValue("DisableAddins", "True")
        End Using
        Dim host As New AutomateWorksCommandLine.ProgramHost(ApplicationHostType.Standalone, "WorkerApplication")
        host.Application = New WorkerApplication(host)

        host.InitializeServices()
        Assert.Equal(0, CInt(Registry.CurrentUser.OpenSubKey("Software\SolidWorks\AddInsStartup\" & addin).GetValue(String.Empty)))
        host.TerminateServices()

        Assert.Equal(1, CInt(Registry.CurrentUser.OpenSubKey("Software\SolidWorks\AddInsStartup\" & addin).GetValue(String.Empty)))
        Registry.CurrentUser.DeleteSubKey("Software\SolidWorks\AddInsStartup\" & addin)
    End Sub

    ''' <summary>
    ''' WorkerApplication.exe started without arguments (as the worker settings start it with Windows): its empty
    ''' command line reaches the worker's ExecuteCommand, which shows the worker's home mode (the program's window is
    ''' WPF, which Mono lacks).
    ''' </summary>
    <Fact>
    Public Sub WorkerStartedWithoutArgumentsShowsItsHomeMode()
        Dim application = StartWorker("http://127.0.0.1:9/")

        application.ExecuteCommand(String.Join(" ", New String() {}))

        Assert.IsType(Of WorkerHomeMode)(application.ActiveMode)
        application.TerminateApplication()
    End Sub

    ''' <summary>
    ''' Credentials the server refuses keep the worker at the login, with the reason in its messages.
    ''' </summary>
    <Fact>
    Public Sub RefusedLoginStaysAtTheLogin()
        Using server As New ServerStandIn()
            Dim application = StartWorker(server.Address)
            application.ActivateLoginMode()
            Dim login = DirectCast(application.ActiveMode, LoginMode)

            Assert.False(login.Login("ann", Encryption.ToSecureString("guess")))

            Assert.Same(login, application.ActiveMode)
            Assert.True(DirectCast(login.Presenter, LoginModePresenter).Messages.HasMessages)
            Assert.Null(application.ServerInfo.Username)
            application.TerminateApplication()
        End Using
    End Sub

End Class
