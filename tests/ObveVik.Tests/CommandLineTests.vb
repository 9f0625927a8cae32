Imports System.IO
Imports Microsoft.Win32
Imports SolbeLia.ObveVik
Imports Xunit

''' <summary>
''' Job 13: ObveVikCommandLine.exe hands its arguments to the standalone sequencer in a console host.
''' </summary>
Public Class CommandLineTests

    Private Shared ReadOnly DataPath As String = Path.Combine(Path.GetDirectoryName(GetType(CommandLineTests).Assembly.Location), "Data")
    Private Shared ReadOnly Sample As String = Path.Combine(DataPath, "Sample.cwpx")
    Private Shared ReadOnly Jobs As String = DocumentJobsHost.DataPath("Jobs.cwpx")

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
    Public Sub FindsTheCopyAndExportVerbsInTheModesAssemblyAndGatesThem()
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
        Assert.Contains("Activating Export Mode...", output.ToString())
        Assert.Contains("The licence is not valid: ExportMode can't be activated.", errors.ToString())
        Assert.Contains("The licence is not valid: CopyMode can't be activated.", errors.ToString())
        Assert.Contains("Unknown command: Print", errors.ToString())
    End Sub

    <Fact>
    Public Sub ParsesNamesWithAndWithoutValues()
        Dim parameters = ObveVikCommandLine.Program.ParseArguments({"-Profile", "a.cwpx", "-SynchronizeLists", "-SynchronizationModes", "Manual;Server"})
        Assert.Equal("a.cwpx", parameters("profile"))
        Assert.Equal(True, parameters("SynchronizeLists"))
        Assert.Equal("Manual;Server", parameters("SynchronizationModes"))
    End Sub

    ''' <summary>Runs the program; errors holds what it wrote to the error output.</summary>
    Private Shared Function Run(args As String(), ByRef errors As String, Optional host As ObveVikCommandLine.ConsoleHost = Nothing) As Integer
        Dim original = Console.Error
        Dim writer As New StringWriter()
        Console.SetError(writer)
        Try
            Return ObveVikCommandLine.Program.Run(args, host)
        Finally
            Console.SetError(original)
            errors = writer.ToString()
        End Try
    End Function

    ''' <summary>A part in the Document Manager stand-in's form, with a description, in a folder of its own.</summary>
    Private Shared Function WritePart() As String
        Dim part = Path.Combine(DocumentJobsHost.NewFolder(), "Bracket.sldprt")
        File.WriteAllText(part, <SwDMDocument activeConfiguration="Default">
                                    <Property name="Description" type="swDmCustomInfoText" value="Bracket"/>
                                    <Configuration name="Default"/>
                                </SwDMDocument>.ToString())
        Return part
    End Function

    ' With the refusing licence stand-in a mode the add-in's menu gates (a properties mode) is
    ' refused with a message; the home mode, which the menu always offers, runs; an unknown mode is shown. Refusals end
    ' with exit code 1.
    <Fact>
    Public Sub RefusesAGatedModeAndShowsAnUnknownOne()
        Dim errors As String = Nothing
        Assert.Equal(1, Run({"-Profile", Sample, "-Mode", "Properties"}, errors))
        Assert.Contains("The licence is not valid: PropertiesMode can't be activated.", errors)

        Assert.Equal(0, Run({"-Profile", Sample}, errors))
        Assert.Equal(String.Empty, errors)

        Assert.Equal(1, Run({"-Profile", Sample, "-Mode", "Drawing"}, errors))
        Assert.Contains("Mode not found: Drawing", errors)
    End Sub

    ' The profile given replaces the active profile of the registry for the run.
    <Fact>
    Public Sub RunsTheProfileItIsGiven()
        Using general = Registry.CurrentUser.CreateSubKey("Software\GarneRia Software\ObveVik 6\General")
            general.SetValue("ActiveProfile", Sample)
            Try
                Dim host As New ObveVikCommandLine.ConsoleHost()
                Assert.Equal(0, Run({"-Profile", Jobs}, Nothing, host))
                Assert.Equal(Jobs, host.Application.Settings.ActiveProfile)
                Assert.Equal("Jobs.cwpx", host.Application.Profile.FileName)
            Finally
                general.DeleteValue("ActiveProfile")
            End Try
        End Using
    End Sub

    ' The document given is read through the Document Manager, which the file system context
    ' makes by its ProgId (the stand-in's class factory here).
    <Fact>
    Public Sub ReadsTheDocumentItIsGiven()
        Dim part = WritePart()
        Dim host As New ObveVikCommandLine.ConsoleHost()
        Assert.Equal(0, Run({"-Profile", Jobs, "-Document", part}, Nothing, host))
        Dim document = host.Application.ActiveDocument
        Assert.Equal(part, document.FullPath)
        Assert.Equal("Default", document.ActiveConfigurationName)
    End Sub

    ' In the application as the command line makes it (a console host, no CAD session) the properties
    ' mode reads a part through the Document Manager, and its applied edit reaches the file. The test begins behind
    ' the licence check: it makes the mode as the mode factory does.
    <Fact>
    Public Sub AppliedPropertiesReachTheFile()
        Dim part = WritePart()
        Dim host As New ObveVikCommandLine.ConsoleHost()
        Dim app As New SolbeLia.ObveVik.Application(host)
        host.Application = app
        host.InitializeServices()
        app.InitializeApplication()
        app.ActivateProfile(Jobs, False, False)
        Dim mode As New PropertiesMode(app)
        mode.Activate({app.Profile.Root.FindChildren(Of PropertiesModeSection)().Single()})
        mode.SetActiveDocument(part, Nothing, True)
        Assert.Equal("Bracket", mode.SelectedItem.Variable("Description").Value)

        mode.SelectedItem.Variable("Description").Value = "Bracket, welded"
        mode.ApplyChanges()
        app.TerminateApplication()
        host.TerminateServices()

        Assert.Equal("Bracket, welded", XElement.Load(part).<Property>.Single(Function(p) p.@name = "Description").@value)
    End Sub

End Class
