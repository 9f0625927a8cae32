Imports System.IO
Imports SolbeLia.ObveVik
Imports SolbeLia.ProfileEditor
Imports Xunit

Partial Public Class EditorJobsTests

    <Fact>
    Public Sub BuiltinFeatureIsAddedFromTheFeaturesFolderAndLoadsItsVariables()
        Dim folder = Path.Combine(Path.GetDirectoryName(GetType(ProfileSection).Assembly.Location), "Features")
        Directory.CreateDirectory(Path.Combine(folder, "Samples"))
        File.Copy(DataFile("Holes.cwfx"), Path.Combine(folder, "Samples", "Holes.cwfx"), True)
        Try
            Dim mode = OpenInEditor(CopyOfProfile("Sample.cwpx"))
            Dim features = mode.Profile.Root.Features
            Dim menu = mode.Presenter.Root.FindPresenter(features).InternalCreateContextMenu()
            Dim samples = menu.Children.OfType(Of BuiltinFeaturesMenuItem)().Single().Children.Single()
            Dim holes = samples.Children.OfType(Of AddBuiltinFeatureMenuItem)().Single(Function(i) i.Header = "Holes")

            holes.Execute(Nothing)
            mode.Application.RunPendingTasks()

            Dim added = Assert.Single(features.Children.OfType(Of BuiltinFeatureSection)())
            Assert.Equal("Holes.cwfx", added.FileName)
            Assert.Contains("Diameter", VariableNames(mode))
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

End Class
