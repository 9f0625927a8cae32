Imports SolbeLia.ObveVik
Imports SolbeLia.ProfileEditor
Imports Xunit

Partial Public Class EditorJobsTests

    <Fact>
    Public Sub ImportPrintSettingsNeedsModeSettings()
        Dim mode = OpenInEditor(CopyOfProfile("LegacyPrint.cwpx"))
        Dim printMode = mode.Profile.Root.AllSections.OfType(Of PrintModeSection)().Single()
        Dim menu = mode.Presenter.Root.FindPresenter(printMode).InternalCreateContextMenu()

        Dim failure = Assert.Throws(Of PrintSettingsImportException)(Sub() menu.Children.OfType(Of ImportPrintSettingsMenuItem)().Single().Execute(Nothing))

        Assert.Equal("Print mode based on mode settings has not been set.", failure.Message)
    End Sub

End Class
