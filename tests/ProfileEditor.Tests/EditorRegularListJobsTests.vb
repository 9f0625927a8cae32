Imports SolbeLia.ObveVik
Imports SolbeLia.ProfileEditor
Imports Xunit

Partial Public Class EditorJobsTests

    ''' <summary>
    ''' The Bolts text-file list (M6;20, M8;30) converted to a regular list through its menu, as the convert job does.
    ''' </summary>
    Private Shared Function OpenConvertedRegularList(ByRef regularList As RegularListSection) As ProfileEditorMode
        Dim profileFile = CopyOfProfile("FileLists.cwpx")
        CopyBeside(profileFile, "bolts.txt")
        Dim mode = OpenInEditor(profileFile)
        Dim textList = SelectList(Of TextFileListEditorPresenter)(mode, "Bolts")
        PumpUntil(Function() textList.IsValid)
        textList.SectionPresenter.InternalCreateContextMenu().Children.OfType(Of ConvertToRegularListMenuItem)().Single().Execute(Nothing)
        regularList = mode.Profile.Root.Lists.RegularLists.Children.OfType(Of RegularListSection)().Single()
        Return mode
    End Function

    <Fact>
    Public Sub RegularListEditorShowsAddsEditsAndReordersRows()
        Dim regularList As RegularListSection = Nothing
        Dim mode = OpenConvertedRegularList(regularList)

        mode.Presenter.TrySetSelectedProfileSection(mode.Presenter.Root.FindPresenter(regularList))
        Dim editor = Assert.IsType(Of RegularListEditorPresenter)(mode.Presenter.TopLevelEditor)
        Dim size = editor.ColumnPresenters.Single(Function(c) c.Name = "Size").Column.Id
        Assert.Equal({"M6", "M8"}, editor.RowPresenters.Select(Function(r) r(size)))

        editor.AddRowCommand.Execute(Nothing)
        editor.RowPresenters.Last()(size) = "M10"
        Assert.Equal({"M6", "M8", "M10"}, regularList.Rows.Select(Function(r) r(size)))
        Assert.Equal("M10", editor.RowPresenters.Last().Row.Header)

        editor.ReorderRows(editor.RowPresenters(0), editor.RowPresenters(2))
        Assert.Equal({"M8", "M10", "M6"}, regularList.Rows.Select(Function(r) r(size)))
        Assert.Equal({"M8", "M10", "M6"}, editor.RowPresenters.Select(Function(r) r(size)))
    End Sub

    <Fact>
    Public Sub TableRowEditorEditsTheSelectedRow()
        Dim regularList As RegularListSection = Nothing
        Dim mode = OpenConvertedRegularList(regularList)
        Dim row = regularList.Rows.First()
        mode.Presenter.TrySetSelectedProfileSection(mode.Presenter.Root.FindPresenter(row))
        Dim editor = Assert.IsType(Of TableRowEditorPresenter)(mode.Presenter.TopLevelEditor)
        Dim length = editor.ColumnPresenters.Single(Function(c) c.Column.Name = "Length").Column.Id
        editor.RowPresenters.Single()(length) = "25"

        Assert.Equal("25", row(length))
    End Sub

End Class
