Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik

''' <summary>
''' ObveVikCommandLine.exe -Profile "x.cwpx" [-Mode Name] [-Document "x.sldprt"] [-SynchronizeLists
''' [-SynchronizationModes A;B]]: creates the application in a console host and hands the arguments
''' to the standalone sequencer. Exits with 0 when the run ended without an error, else 1.
''' </summary>
Public Module Program

    Public Function Main(args As String()) As Integer
        Application.InitializeUsageProxy("ObveVikCommandLine", GetType(Program).Assembly.GetName().Version, ApplicationHostType.Console.ToString(), String.Empty)
        Try
            Return Run(args)
        Finally
            Application.TerminateUsageProxy()
        End Try
    End Function

    ''' <summary>
    ''' Runs the arguments in a console host (a new one unless given); 0 when the run ended without
    ''' an error.
    ''' </summary>
    Public Function Run(args As String(), Optional host As ConsoleHost = Nothing) As Integer
        If host Is Nothing Then host = New ConsoleHost()
        Dim application As New Application(host)
        host.Application = application
        Try
            host.InitializeServices()
            application.InitializeApplication()
            Dim sequencer As New StandaloneApplicationSequencer(application)
            Using sequencer.Subscribe(host)
                sequencer.Initialize(ParseArguments(args))
                sequencer.Start()
                application.RunPendingTasks()
            End Using
            Return If(host.Failures = 0, 0, 1)
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 1
        Finally
            application.TerminateApplication()
            host.TerminateServices()
        End Try
    End Function

    ''' <summary>
    ''' "-Name value" pairs; a name not followed by a value (-SynchronizeLists) is True.
    ''' </summary>
    Public Function ParseArguments(args As String()) As Dictionary(Of String, Object)
        Dim result As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Dim i = 0
        While i < args.Length
            If args(i).StartsWith("-") Then
                Dim name = args(i).TrimStart("-"c)
                If i + 1 < args.Length AndAlso Not args(i + 1).StartsWith("-") Then
                    result(name) = args(i + 1)
                    i += 1
                Else
                    result(name) = True
                End If
            End If
            i += 1
        End While
        Return result
    End Function

End Module
