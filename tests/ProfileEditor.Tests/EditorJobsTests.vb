Imports System.IO
Imports SolbeLia.ObveVik
Imports SolbeLia.ProfileEditor
Imports Xunit

Partial Public Class EditorJobsTests

    Private Shared Function DataFile(name As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", name)
    End Function

    ''' <summary>
    ''' A copy of a test profile in a folder of its own.
    ''' </summary>
    Private Shared Function CopyOfProfile(name As String) As String
        Dim folder = Path.Combine(Path.GetTempPath(), "ProfileEditorTests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim target = Path.Combine(folder, name)
        File.Copy(DataFile(name), target)
        Return target
    End Function

    Private Shared Function StartEditor() As SolbeLia.ProfileEditor.Application
        Dim host As New EditorHost()
        Dim application As New SolbeLia.ProfileEditor.Application(host)
        host.Application = application
        application.InitializeServices()
        Return application
    End Function

    ''' <summary>
    ''' The editor started as ProfileEditor.exe starts it, with the profile opened in the editor mode.
    ''' </summary>
    Private Shared Function OpenInEditor(profileFile As String) As ProfileEditorMode
        Dim application = StartEditor()
        application.ActivateProfileEditorMode(profileFile)
        Return CType(application.ActiveMode, ProfileEditorMode)
    End Function

    <Fact>
    Public Sub OpenExistingProfileShowsItsTree()
        Dim mode = OpenInEditor(CopyOfProfile("Sample.cwpx"))

        Assert.NotNull(mode.Profile)
        Dim root = mode.Presenter.Root
        Assert.NotNull(root)
        Dim variable = mode.Profile.Root.Variables.AllVariables.Single(Function(v) v.Name = "Description")
        Assert.NotNull(root.FindPresenter(variable))
    End Sub

End Class
