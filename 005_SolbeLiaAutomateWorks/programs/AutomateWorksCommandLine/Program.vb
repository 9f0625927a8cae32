Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad

''' <summary>
''' AutomateWorksCommandLine.exe -Mode RunConfigurator [-SelectedRowsOnly True] [-ShowProgress]:
''' runs the command sheet of the configurator, the active workbook of the running Excel, through
''' the application's engine, as the Excel add-in starts it. Exits with 0 when every step ran, 1 when a step or the run failed.
''' </summary>
Public Module Program

    Public Function Main(args As String()) As Integer
        AutomateWorksApplication.InitializeUsageProxy("AutomateWorksCommandLine", GetType(Program).Assembly.GetName().Version, ApplicationHostType.Console.ToString(), String.Empty)
        Try
            Return Run(args)
        Finally
            AutomateWorksApplication.TerminateUsageProxy()
        End Try
    End Function

    ''' <summary>
    ''' Runs the command line in a console host; 0 when the run ended and no step failed.
    ''' </summary>
    Public Function Run(args As String()) As Integer
        Dim host As New ProgramHost(ApplicationHostType.Console, String.Empty)
        Dim application As New AutomateWorksApplication(host)
        host.Application = application

        Try
            application.InitializeApplication()
            Using application.Subscribe(host)
                application.ExecuteCommand(String.Join(" ", args))
                Dim runMode = TryCast(application.ActiveMode, RunMode)
                If runMode Is Nothing Then
                    Console.Error.WriteLine("The configurator was not run.")
                    Return 1
                End If
                If Not runMode.Wait(Threading.Timeout.InfiniteTimeSpan) OrElse runMode.IsCanceled Then Return 1
                If runMode.Completed IsNot Nothing AndAlso Not runMode.Completed.Success Then
                    Console.Error.WriteLine(runMode.Completed.Message)
                    Return 1
                End If
                Return If(host.Failures = 0, 0, 1)
            End Using
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 1
        Finally
            application.TerminateApplication()
        End Try
    End Function

End Module
