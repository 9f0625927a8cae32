Imports SolbeLia.ObveVik
Imports SolbeLia.ProfileEditor
Imports Xunit

Partial Public Class EditorJobsTests

    <Fact>
    Public Sub AddedSpreadsheetColumnListPreviewsTheColumnRows()
        DispatcherContext.Patch()
        DataViewOfTable.Patch()
        Dim profileFile = CopyOfProfile("SpreadsheetLists.cwpx")
        Dim workbook = CopyBeside(profileFile, "tools.xlsx")
        Dim mode = OpenInEditor(profileFile)
        Dim folder = mode.Profile.Root.Lists.FileLists.Children.OfType(Of DataFolderSection)().Single()

        mode.Presenter.Root.FindPresenter(folder).InternalCreateContextMenu().Children.OfType(Of AddChildSectionMenuItem(Of ExcelColumnListSection))().Single().Execute(Nothing)
        Dim editor = Assert.IsType(Of ExcelColumnListEditorPresenter)(mode.Presenter.TopLevelEditor)
        editor("WorksheetName").Value = "Tools"
        editor("Column").Value = "B"
        editor("FileName").Value = workbook
        PumpUntil(Function() editor.DataView IsNot Nothing AndAlso editor.DataView.Count > 0)

        Assert.True(editor.IsValid, editor.ErrorMessage)
        Assert.Equal({"Drill", "12", "Reamer"}, Rows(editor.DataView))
    End Sub

    <Fact>
    Public Sub SpreadsheetColumnListWithMissingWorkbookShowsTheError()
        Dim mode = OpenInEditor(CopyOfProfile("SpreadsheetLists.cwpx"))

        Dim editor = SelectList(Of ExcelColumnListEditorPresenter)(mode, "Tools")

        Assert.False(editor.IsValid)
        Assert.Contains("tools.xlsx", editor.ErrorMessage)
    End Sub

End Class
