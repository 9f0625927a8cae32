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

    <Fact>
    Public Sub ParsesNamesWithAndWithoutValues()
        Dim parameters = ObveVikCommandLine.Program.ParseArguments({"-Profile", "a.cwpx", "-SynchronizeLists", "-SynchronizationModes", "Manual;Server"})
        Assert.Equal("a.cwpx", parameters("profile"))
        Assert.Equal(True, parameters("SynchronizeLists"))
        Assert.Equal("Manual;Server", parameters("SynchronizationModes"))
    End Sub

End Class
