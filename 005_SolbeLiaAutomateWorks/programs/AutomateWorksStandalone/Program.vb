Imports System.Windows
Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

''' <summary>
''' AutomateWorksStandalone.exe [-Mode Link]: the stand-alone AutomateWorks program (as the Excel
''' add-in starts it to link a configurator). Creates the application in a stand-alone host, carries
''' out the command line as the CAD add-in's ExecuteCommand does and shows the main window.
''' </summary>
Public Module Program

    <STAThread>
    Public Sub Main(args As String())
        Dim wpfApplication As New System.Windows.Application With {.ShutdownMode = ShutdownMode.OnMainWindowClose}
        AutomateWorksApplication.InitializeUsageProxy("AutomateWorksStandalone", GetType(Program).Assembly.GetName().Version, ApplicationHostType.Standalone.ToString(), String.Empty)
        Dim host As New ProgramHost(ApplicationHostType.Standalone, "StandaloneApplication")
        Dim application As New AutomateWorksApplication(host)
        host.Application = application

        application.InitializeApplication()
        application.ExecuteCommand(String.Join(" ", args))
        If application.MainUserInterface Is Nothing Then
            Console.Error.WriteLine("No main window: the host has no user interface for the application.")
        Else
            application.MainUserInterface.Show()
            wpfApplication.Run()
        End If
        application.TerminateApplication()
        AutomateWorksApplication.TerminateUsageProxy()
    End Sub

End Module
