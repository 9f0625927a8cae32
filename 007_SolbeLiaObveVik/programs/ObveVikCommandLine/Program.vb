Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik

''' <summary>
''' ObveVikCommandLine.exe -Profile "x.cwpx" [-Mode Name] [-Document "x.sldprt"] [-SynchronizeLists
''' [-SynchronizationModes A;B]], or ObveVikCommandLine.exe Copy|Export -SourceDocument "x.sldasm" ...:
''' creates the application in a console host and hands the arguments to the standalone sequencer,
''' or to the one the verb names. Exits with 0 when the run ended without an error, else 1.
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
            Dim sequencer = CreateSequencer(application, args)
            Dim running As New Windows.Threading.DispatcherFrame()
            Using feeds = sequencer.Subscribe(host), ending = sequencer.Subscribe(Sub(feed) Return, Sub(ex) running.Continue = False, Sub() running.Continue = False)
                sequencer.Initialize(ParseArguments(args))
                sequencer.Start()
                application.RunPendingTasks()
                ' A verb's sequencer (copy, export) goes on working on the dispatcher until it ends.
                If TypeOf sequencer IsNot StandaloneApplicationSequencer Then Windows.Threading.Dispatcher.PushFrame(running)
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
    ''' The sequencer a leading verb names by its key ("Copy", "Export", as the CAD command runner
    ''' starts the program), from the assemblies of the application's modes; without a verb the
    ''' standalone sequencer.
    ''' </summary>
    Public Function CreateSequencer(application As Application, args As String()) As IApplicationSequencer
        If args.Length = 0 OrElse args(0).StartsWith("-") Then Return New StandaloneApplicationSequencer(application)
        For Each modeAssembly In application.AvailableModes.Select(Function(d) d.ModeType.Assembly).Distinct()
            Dim types As Type()
            Try
                types = modeAssembly.GetTypes()
            Catch ex As Reflection.ReflectionTypeLoadException
                types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
            End Try
            Dim sequencerType = types.FirstOrDefault(Function(t) IsSequencer(t, args(0)))
            If sequencerType IsNot Nothing Then Return CType(Activator.CreateInstance(sequencerType, application), IApplicationSequencer)
        Next
        Throw New ArgumentException("Unknown command: " & args(0))
    End Function

    Private Function IsSequencer(t As Type, key As String) As Boolean
        Try
            Return GetType(IApplicationSequencer).IsAssignableFrom(t) AndAlso
                   t.GetCustomAttributes(GetType(ApplicationSequencerAttribute), False).Cast(Of ApplicationSequencerAttribute)().Any(Function(a) a.Key = key)
        Catch ex As TypeLoadException
            ' Types over a framework the runtime lacks (workflow activities) can't be sequencers.
            Return False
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
