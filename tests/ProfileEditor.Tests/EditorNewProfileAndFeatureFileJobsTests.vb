Imports System.IO
Imports SolbeLia.Library
Imports SolbeLia.ObveVik
Imports SolbeLia.ProfileEditor
Imports Xunit

Partial Public Class EditorJobsTests

    <Fact>
    Public Sub CreateNewProfileOpensAnEmptyProfileThatSavesAndReopens()
        Dim application = StartEditor()
        application.ActivateMode(application.AvailableModes.Single(Function(m) m.ModeType Is GetType(SolbeLia.ProfileEditor.HomeMode)))
        Dim home = CType(application.ActiveMode.Presenter, SolbeLia.ProfileEditor.HomeModePresenter)

        CType(home.CreateNewProfileCommand, CommandPresenterBase).Execute(Nothing)

        Dim mode = Assert.IsType(Of ProfileEditorMode)(application.ActiveMode)
        Assert.True(mode.Profile.DocumentIsNewAndHasNotYetBeenSaved)
        Assert.Same(mode.Presenter.Root, mode.Presenter.SelectedProfileSection)
        Assert.Empty(mode.Profile.Root.Variables.AllVariables)
        Assert.NotNull(mode.Presenter.Root.FindPresenter(mode.Profile.Root.Features))
        mode.Profile.Root.ProfileDescription = "New profile"

        ' What Save As does once its dialog has given a file name.
        Dim fileName = Path.Combine(Path.GetTempPath(), "ProfileEditorTests", Guid.NewGuid().ToString("N") & ".cwpx")
        Directory.CreateDirectory(Path.GetDirectoryName(fileName))
        mode.Profile.SaveAs(fileName)
        Dim reopened = OpenInEditor(fileName)
        Assert.Equal("New profile", reopened.Profile.Root.ProfileDescription)
        Assert.NotNull(reopened.Presenter.Root.FindPresenter(reopened.Profile.Root.Features))
    End Sub

    Private Shared Function VariableNames(mode As ProfileEditorMode) As IEnumerable(Of String)
        Return mode.Profile.Root.Variables.AllVariables.Select(Function(v) v.Name)
    End Function

    <Fact>
    Public Sub FeatureFileIsAddedExplodedAndSavedAsFeatureFile()
        Dim profileFile = CopyOfProfile("FeatureFile.cwpx")
        File.Copy(DataFile("Holes.cwfx"), Path.Combine(Path.GetDirectoryName(profileFile), "Holes.cwfx"))
        Dim mode = OpenInEditor(profileFile)
        Dim features = mode.Profile.Root.Features
        Dim fileFeature = Assert.IsType(Of FileBasedFeatureSection)(Assert.Single(features.Children))
        Assert.Contains("Diameter", VariableNames(mode))

        mode.Presenter.Root.FindPresenter(fileFeature).InternalCreateContextMenu().
            Children.OfType(Of ExplodeFeatureMenuItem)().Single().Execute(Nothing)

        Dim folder = Assert.IsType(Of UserDefinedFeatureSection)(Assert.Single(features.Children))
        Assert.Equal("Holes", folder.Name)
        Assert.Equal(2, folder.Children.OfType(Of CreateSectionFeatureSection)().Count())
        Assert.Contains("Diameter", VariableNames(mode))

        ' What Save feature as does once its dialog has given a file name.
        Dim exported = Path.Combine(Path.GetDirectoryName(profileFile), "Exported", "Holes.cwfx")
        folder.ExportAs(exported)
        Dim document As New FeatureDocument()
        document.Load(exported)
        Assert.Equal(2, document.Root.Children.OfType(Of CreateSectionFeatureSection)().Count())
    End Sub

    <Fact>
    Public Sub CleanUpMovesAnInputIntoTheFolderOfItsVariable()
        Dim mode = OpenInEditor(CopyOfProfile("CleanUp.cwpx"))
        Dim folders = mode.Profile.Root.Features.Children.OfType(Of UserDefinedFeatureSection)().ToArray()
        Dim input = folders(1).Children.OfType(Of CreateSectionFeatureSection)().Single(Function(f) f.SectionType Is GetType(VariableInputSection))

        mode.Presenter.Root.FindPresenter(folders(1)).InternalCreateContextMenu().
            Children.OfType(Of CleanUpMenuItem)().Single().Execute(Nothing)

        Assert.Same(folders(0), input.Parent)
        Assert.Equal(1, folders(1).Children.Count())
    End Sub

    <Fact>
    Public Sub MissingFeatureFileOpensEmptyAndCannotBeExploded()
        Dim mode = OpenInEditor(CopyOfProfile("FeatureFile.cwpx"))
        Dim fileFeature = Assert.IsType(Of FileBasedFeatureSection)(Assert.Single(mode.Profile.Root.Features.Children))
        Assert.Empty(fileFeature.Children)
        Dim explode = mode.Presenter.Root.FindPresenter(fileFeature).InternalCreateContextMenu().Children.OfType(Of ExplodeFeatureMenuItem)().Single()

        Assert.Throws(Of InvalidOperationException)(Sub() explode.Execute(Nothing))
        Assert.Same(fileFeature, Assert.Single(mode.Profile.Root.Features.Children))
    End Sub

End Class
