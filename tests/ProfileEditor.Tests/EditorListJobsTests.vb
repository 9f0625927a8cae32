Imports System.Data
Imports HarmonyLib
Imports System.IO
Imports System.Windows.Threading
Imports SolbeLia.ObveVik
Imports SolbeLia.ProfileEditor
Imports Xunit

Partial Public Class EditorJobsTests

    Private Shared Function CopyBeside(profileFile As String, name As String) As String
        Dim target = Path.Combine(Path.GetDirectoryName(profileFile), name)
        File.Copy(DataFile(name), target)
        Return target
    End Function

    ''' <summary>
    ''' Runs the dispatcher's queue, as the editor's window would, until the condition holds.
    ''' </summary>
    Private Shared Sub PumpUntil(condition As Func(Of Boolean))
        Dim timer = Stopwatch.StartNew()
        While Not condition() AndAlso timer.Elapsed < TimeSpan.FromSeconds(20)
            Dim frame As New DispatcherFrame()
            Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background, New Action(Sub() frame.Continue = False))
            Dispatcher.PushFrame(frame)
            Threading.Thread.Sleep(20)
        End While
    End Sub

    Private Shared Function Rows(view As DataView) As String()
        Return view.Cast(Of DataRowView)().Select(Function(r) String.Join("|", r.Row.ItemArray.Skip(1))).ToArray()
    End Function

    Private Shared Function SelectList(Of TEditor As EditorPresenter)(mode As ProfileEditorMode, name As String) As TEditor
        DispatcherContext.Patch()
        DataViewOfTable.Patch()
        Dim list = mode.Profile.Root.Lists.FileLists.FindChildren(Of ListSection)().Single(Function(l) l.Name = name)
        mode.Presenter.TrySetSelectedProfileSection(mode.Presenter.Root.FindPresenter(list))
        Return Assert.IsType(Of TEditor)(mode.Presenter.TopLevelEditor)
    End Function

    <Fact>
    Public Sub AddedTextFileListPreviewsTheFileRows()
        DispatcherContext.Patch()
        DataViewOfTable.Patch()
        Dim profileFile = CopyOfProfile("FileLists.cwpx")
        Dim parts = CopyBeside(profileFile, "parts.txt")
        Dim mode = OpenInEditor(profileFile)
        Dim folder = mode.Profile.Root.Lists.FileLists.Children.OfType(Of DataFolderSection)().Single()

        mode.Presenter.Root.FindPresenter(folder).InternalCreateContextMenu().Children.OfType(Of AddChildSectionMenuItem(Of TextFileSection))().Single().Execute(Nothing)
        Dim editor = Assert.IsType(Of TextFileListEditorPresenter)(mode.Presenter.TopLevelEditor)
        editor("TreatFirstRowAsColumnHeaders").Value = "true"
        editor("FileName").Value = parts
        PumpUntil(Function() editor.DataView IsNot Nothing AndAlso editor.DataView.Count > 0)

        Assert.True(editor.IsValid, editor.ErrorMessage)
        Assert.Equal({"P1|Bracket", "P2|Plate; 4 mm"}, Rows(editor.DataView))
    End Sub

    <Fact>
    Public Sub TextFileListWithMissingFileShowsTheError()
        Dim mode = OpenInEditor(CopyOfProfile("FileLists.cwpx"))

        Dim editor = SelectList(Of TextFileListEditorPresenter)(mode, "Bolts")
        PumpUntil(Function() Not editor.IsReadingTable)

        Assert.False(editor.IsValid)
        Assert.Contains("bolts.txt", editor.ErrorMessage)
    End Sub

    <Fact>
    Public Sub XmlFileListPreviewsTheFileRows()
        Dim profileFile = CopyOfProfile("FileLists.cwpx")
        CopyBeside(profileFile, "finishes.xml")
        Dim mode = OpenInEditor(profileFile)

        Dim editor = SelectList(Of XmlFileListEditorPresenter)(mode, "Finishes")

        Assert.Equal({"F1|Zinc plated", "F2|Painted"}, Rows(editor.DataView))
    End Sub

    <Fact>
    Public Sub ConvertTextFileListToRegularListAndBack()
        Dim profileFile = CopyOfProfile("FileLists.cwpx")
        CopyBeside(profileFile, "bolts.txt")
        Dim mode = OpenInEditor(profileFile)
        Dim editor = SelectList(Of TextFileListEditorPresenter)(mode, "Bolts")
        PumpUntil(Function() editor.IsValid)

        editor.SectionPresenter.InternalCreateContextMenu().Children.OfType(Of ConvertToRegularListMenuItem)().Single().Execute(Nothing)

        Assert.Empty(mode.Profile.Root.Lists.FileLists.FindChildren(Of TextFileSection)())
        Dim regularList = mode.Profile.Root.Lists.RegularLists.Children.OfType(Of RegularListSection)().Single()
        Assert.Equal({"Size", "Length"}, regularList.Columns.Select(Function(c) c.Name))

        ' The save dialog (WinForms SaveFileDialog) answers the file name; the menu item hands it to the list.
        Dim convertBack = mode.Presenter.Root.FindPresenter(regularList).InternalCreateContextMenu().Children.OfType(Of ConvertToTextFileListMenuItem)().Single()
        Assert.True(convertBack.CanExecute)
        Dim target = Path.Combine(Path.GetDirectoryName(profileFile), "converted.txt")
        Dim textList = regularList.ConvertToTextFileList(Function() target)

        Assert.Equal("'Size;Length" & vbCrLf & "M6;20" & vbCrLf & "M8;30" & vbCrLf, File.ReadAllText(target))
        Assert.Equal(target, textList.FileName.FullName)
    End Sub

End Class

''' <summary>
''' Plays the part of the framework's DataTable.AsDataView, which Mono leaves unimplemented (it throws
''' PlatformNotSupportedException): the list editors show their table through it. It gives the view of
''' the table's rows, as the framework does.
''' </summary>
Friend Module DataViewOfTable

    Private _patched As Boolean

    Public Sub Patch()
        If _patched Then Return
        Dim harmony As New Harmony("ProfileEditor.Tests.DataView")
        harmony.Patch(AccessTools.Method(Type.GetType("System.Data.DataTableExtensions, System.Data.DataSetExtensions, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089"), "AsDataView", {GetType(DataTable)}), prefix:=New HarmonyMethod(AccessTools.Method(GetType(DataViewOfTable), NameOf(AsDataView))))
        _patched = True
    End Sub

    Private Function AsDataView(__0 As DataTable, ByRef __result As DataView) As Boolean
        __result = New DataView(__0)
        Return False
    End Function

End Module
