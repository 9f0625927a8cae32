Imports QuaneniaSoftware.Windows.Controls.Ribbon
Imports SolbeLia.ProfileEditor
Imports Xunit

Partial Public Class EditorJobsTests

    ''' <summary>
    ''' The editor with the ribbon's recent-documents list played as RibbonView joins it: each recent-files presenter
    ''' the application menu gets fills a new list from its saved data and is handed the list's calls.
    ''' </summary>
    Private Shared Function StartEditorWithRecentList(lists As List(Of RecentDocumentManager)) As SolbeLia.ProfileEditor.Application
        Dim application = StartEditor()
        AddHandler CType(application.Presenter, ApplicationPresenter).PropertyChanged,
            Sub(sender, e)
                If e.PropertyName <> "RecentFiles" Then Return
                Dim recentFiles = CType(sender, ApplicationPresenter).RecentFiles
                Dim list As New RecentDocumentManager()
                list.Deserialize(recentFiles.SerializedData)
                recentFiles.NotifyDocumentOpened = Sub(path) list.NotifyDocumentOpened(New Uri(path))
                recentFiles.Serialize = AddressOf list.Serialize
                lists.Add(list)
            End Sub
        Return application
    End Function

    <Fact>
    Public Sub RecentProfilesAreKeptAcrossModesAndStarts()
        Dim gauges = CopyOfProfile("Sample.cwpx")
        Dim fixtures = CopyOfProfile("Print.cwpx")
        Dim lists As New List(Of RecentDocumentManager)
        Dim first = StartEditorWithRecentList(lists)
        first.ActivateProfileEditorMode(gauges)
        first.ActivateProfileEditorMode(fixtures)
        Assert.Equal({fixtures, gauges}, lists.Last().Documents.Take(2).Select(Function(u) u.OriginalString))
        first.TerminateApplication()

        StartEditorWithRecentList(lists).ActivateProfileEditorMode(Nothing)

        Assert.Equal({fixtures, gauges}, lists.Last().Documents.Take(2).Select(Function(u) u.OriginalString))
        ' The list the test left in the user's settings is removed.
        Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\GarneRia Software\ProfileEditor\General", True).DeleteValue("RecentlyOpenedDocuments")
    End Sub

    <Fact>
    Public Sub SaveIsEnabledAfterAnEditUntilSaved()
        Dim application = StartEditor()
        application.ActivateProfileEditorMode(CopyOfProfile("Sample.cwpx"))
        Dim mode = CType(application.ActiveMode, ProfileEditorMode)
        Dim tab = CType(application.Presenter, ApplicationPresenter).CommandTabs.Children.OfType(Of ProfileEditorModeMenuItem)().Single()
        Dim save = tab.Children.Single().Children.OfType(Of SaveProfileCommand)().Single()
        Assert.False(save.CanExecute)
        mode.Presenter.TrySetSelectedProfileSection(mode.Presenter.Root.FindPresenter(mode.Profile.Root.Variables.AllVariables.Single()))

        CType(mode.Presenter.TopLevelEditor, VariableEditorPresenter)("Name").Value = "Weight"
        Assert.True(save.CanExecute)
        save.Execute(Nothing)
        application.RunPendingTasks()

        Assert.False(save.CanExecute)
    End Sub

End Class
