Imports SolbeLia.ObveVik
Imports SolbeLia.ProfileEditor
Imports Xunit

Partial Public Class EditorJobsTests

    <Fact>
    Public Sub RebuildListsErrorsOfSections()
        Dim mode = OpenInEditor(CopyOfProfile("Broken.cwpx"))

        mode.Rebuild()

        Dim results = AllPresenters(mode.Presenter.Root).Where(Function(p) p.ValidationResult IsNot Nothing).ToList()
        Dim failing = Assert.Single(results.Where(Function(p) p.ValidationResult.HasErrors))
        Assert.IsType(Of MakeIndependentModeSection)(failing.Section)
        Assert.Equal("Classifications is not set.", failing.ValidationResult.Errors.Single().Message)
    End Sub

    Private Shared Function AllPresenters(presenter As ProfileSectionPresenter) As IEnumerable(Of ProfileSectionPresenter)
        Return {presenter}.Concat(presenter.Children.ToArray().SelectMany(AddressOf AllPresenters))
    End Function

    <Fact>
    Public Sub VariableMenuCopiesItsId()
        Dim mode = OpenInEditor(CopyOfProfile("Sample.cwpx"))
        Dim variable = mode.Profile.Root.Variables.AllVariables.Single(Function(v) v.Name = "Description")
        Dim menu = mode.Presenter.Root.FindPresenter(variable).InternalCreateContextMenu()

        menu.Children.OfType(Of CopyVariableIdToClipboardContextMenu)().Single().Execute(Nothing)

        Assert.Equal($"{{var:{variable.Id}}}", System.Windows.Clipboard.GetText())
    End Sub


    <Fact>
    Public Sub PrintModeMenuCopiesCommandLine()
        Dim mode = OpenInEditor(CopyOfProfile("Print.cwpx"))
        Dim action = mode.Profile.Root.AllSections.Single(Function(s) s.SupportsCommandLineApplication)
        Dim menu = mode.Presenter.Root.FindPresenter(action).InternalCreateContextMenu()

        menu.Children.OfType(Of CopyCommandLineArgumentsContextMenu)().Single().Children.First().Execute(Nothing)

        Dim text = System.Windows.Clipboard.GetText()
        Assert.StartsWith("""", text)
        ' ObveVikCommandLine.exe, which the command names, is beside the editor and runs the profile there.
        Using program = Process.Start(New ProcessStartInfo("mono", $"""{text.Split(""""c)(1)}"" -Profile ""{mode.Profile.FullPath}""") With {.UseShellExecute = False})
            Assert.True(program.WaitForExit(120000))
            Assert.Equal(0, program.ExitCode)
        End Using
        Assert.Contains($"-profile ""{mode.Profile.FullPath}""", text)
        Assert.Contains($" {action.CommandLineApplicationCommand} ", text)
        Assert.EndsWith($"-profile ""{action.Id}""", text)
    End Sub

End Class
