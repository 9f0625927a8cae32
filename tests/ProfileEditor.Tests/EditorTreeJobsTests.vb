Imports System.IO
Imports SolbeLia.ObveVik
Imports SolbeLia.ProfileEditor
Imports Xunit

Partial Public Class EditorJobsTests

    <Fact>
    Public Sub FindSelectsSectionAndSaveWritesProfile()
        Dim fileName = CopyOfProfile("Sample.cwpx")
        Dim mode = OpenInEditor(fileName)

        mode.FindSections("descr")
        Assert.Contains("Description", mode.Presenter.SelectedProfileSection.Section.ToString())

        File.Delete(fileName)
        mode.SaveProfile()
        Assert.Contains("Description", OpenInEditor(fileName).Profile.Root.Variables.AllVariables.Select(Function(v) v.Name))
    End Sub

    <Fact>
    Public Sub DeleteRemovesSectionButNotBuiltinOne()
        Dim mode = OpenInEditor(CopyOfProfile("Sample.cwpx"))
        Dim variable = mode.Profile.Root.Variables.AllVariables.Single(Function(v) v.Name = "Description")

        mode.Presenter.DeleteSection(mode.Presenter.Root.FindPresenter(variable), False)
        mode.Presenter.DeleteSection(mode.Presenter.Root.FindPresenter(mode.Profile.Root.Variables), False)

        Assert.Empty(mode.Profile.Root.Variables.AllVariables)
        Assert.NotNull(mode.Profile.Root.Variables)
        Assert.True(mode.Profile.HasChanges)
    End Sub

    <Fact>
    Public Sub OpeningMissingProfileFails()
        Dim application = StartEditor()

        Assert.ThrowsAny(Of IOException)(Sub() application.ActivateProfileEditorMode(Path.Combine(Path.GetTempPath(), "missing.cwpx")))
    End Sub

    <Fact>
    Public Sub ApiReadsActiveProfilePath()
        Dim fileName = CopyOfProfile("Sample.cwpx")
        Dim application = StartEditor()
        Dim api As IProfileEditorApi = application
        Assert.Null(api.ActiveProfilePath)

        application.ActivateProfileEditorMode(fileName)

        Assert.Equal(fileName, api.ActiveProfilePath)
    End Sub

End Class
