Imports System.IO
Imports SolbeLia.ObveVik
Imports SolbeLia.ProfileEditor
Imports Xunit

Partial Public Class EditorJobsTests

    <Fact>
    Public Sub TestExecutableNumberGeneratorShowsItsNumber()
        Dim mode = OpenInEditor(CopyOfProfile("Sample.cwpx"))
        Dim generator = mode.Profile.Root.NumberGenerators.AddChild(Of ExecutableNumberGeneratorSection)()
        generator.PathToExecutable = New FileInfo("/bin/echo")
        generator.Arguments = "42"
        generator.StartInDirectory = "."
        Dim editor = CType(mode.Presenter.Root.FindPresenter(generator).CreateEditor(Nothing, False), ExecutableNumberGeneratorEditorPresenter)

        editor.TestNumberGeneratorCommand.Execute(Nothing)
        Assert.Equal("42", editor.CounterTestValue)

        generator.PathToExecutable = New FileInfo(Path.Combine(Path.GetTempPath(), "missing-generator"))
        Assert.Throws(Of FileNotFoundException)(Sub() editor.TestNumberGeneratorCommand.Execute(Nothing))
    End Sub

End Class
