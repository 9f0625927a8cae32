Imports System.Windows
Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

''' <summary>
''' WorkerApplication.exe [-Mode SubmitJob]: the AutomateWorks worker, as the worker settings
''' (Windows start-up) and the Excel add-in start it. Creates the worker application in a worker
''' host, carries out the command line and shows the main window.
''' </summary>
Public Module Program

    Private Const UsageRecorderRegistryKeyName As String = "Software\GarneRia Software\AutomateWorks 6\UsageRecorder"

    <STAThread>
    Public Sub Main(args As String())
        Dim wpfApplication As New System.Windows.Application With {.ShutdownMode = ShutdownMode.OnMainWindowClose}
        SolbeLia.AutomateWorks.UsageProxy.AutomateWorksWorker.UsageRecorder.Initialize(UsageRecorderRegistryKeyName, New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(GetType(Global.SolbeLia.AutomateWorks.WorkerApplication).Assembly))
        SolbeLia.AutomateWorks.UsageProxy.AutomateWorksWorker.BeginSession("WorkerApplication", GetType(Program).Assembly.GetName().Version, ApplicationHostType.Standalone.ToString(), String.Empty)
        Dim host As New ProgramHost(ApplicationHostType.Standalone, "WorkerApplication")
        Dim application As New Global.SolbeLia.AutomateWorks.WorkerApplication(host)
        host.Application = application

        host.InitializeServices()
        application.InitializeApplication()
        application.ExecuteCommand(String.Join(" ", args))
        If application.MainUserInterface Is Nothing Then
            Console.Error.WriteLine("No main window: the host has no user interface for the application.")
        Else
            application.MainUserInterface.Show()
            wpfApplication.Run()
        End If
        application.TerminateApplication()
        host.TerminateServices()
        SolbeLia.AutomateWorks.UsageProxy.AutomateWorksWorker.EndSession()
    End Sub

End Module
