Imports System.IO
Imports Xunit

''' <summary>
''' Job 13: ObveVikCommandLine.exe hands its arguments to the standalone sequencer in a console host.
''' </summary>
Public Class CommandLineTests

    Private Shared ReadOnly DataPath As String = Path.Combine(Path.GetDirectoryName(GetType(CommandLineTests).Assembly.Location), "Data")

    <Fact>
    Public Sub RunsAProfileAndFailsOnAMissingOne()
        Assert.Equal(0, ObveVikCommandLine.Program.Main({"-Profile", Path.Combine(DataPath, "Sample.cwpx")}))
        Assert.Equal(1, ObveVikCommandLine.Program.Main({"-Profile", Path.Combine(DataPath, "Missing.cwpx")}))
    End Sub

    ''' <summary>
    ''' The verbs Copy and Export (as the CAD command runner starts the program) run their sequencers, found in the modes
    ''' assembly beside the program, whose modes the program's mode factory offers. Under Mono the export stops, once its
    ''' mode is active, where the mode hands its reader to the WPF dispatcher (Rx's ObserveOn over the
    ''' DispatcherSynchronizationContext that Mono's WindowsBase lacks); the copy mode's constructor first reads the
    ''' translator from the program's container. An unknown verb is refused.
    ''' </summary>
    <Fact>
    Public Sub RunsTheCopyAndExportVerbsFromTheModesAssembly()
        Dim document = Path.Combine(Path.GetTempPath(), "main.sldasm")
        Dim output As New StringWriter(), errors As New StringWriter()
        Dim standardOutput = Console.Out, standardError = Console.Error
        Console.SetOut(output)
        Console.SetError(errors)
        Try
            Assert.Equal(1, ObveVikCommandLine.Program.Run({"Export", "-SourceDocument", document}))
            Assert.Equal(1, ObveVikCommandLine.Program.Run({"Copy", "-SourceDocument", document, "-TargetDirectory", Path.GetTempPath()}))
            Assert.Equal(1, ObveVikCommandLine.Program.Run({"Print", "-SourceDocument", document}))
        Finally
            Console.SetOut(standardOutput)
            Console.SetError(standardError)
        End Try
        Assert.Contains("Starting export sequence...", output.ToString())
        Assert.Contains("Activating Copy Mode...", output.ToString())
        Assert.Contains("Unknown command: Print", errors.ToString())
    End Sub

    <Fact>
    Public Sub ParsesNamesWithAndWithoutValues()
        Dim parameters = ObveVikCommandLine.Program.ParseArguments({"-Profile", "a.cwpx", "-SynchronizeLists", "-SynchronizationModes", "Manual;Server"})
        Assert.Equal("a.cwpx", parameters("profile"))
        Assert.Equal(True, parameters("SynchronizeLists"))
        Assert.Equal("Manual;Server", parameters("SynchronizationModes"))
    End Sub

End Class
