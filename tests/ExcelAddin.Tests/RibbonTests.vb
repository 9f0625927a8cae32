Imports System.IO
Imports System.Windows.Input
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' Job 1 of [L16]: the AutomateWorks ribbon in Excel, started and clicked as the runner (stubs/ExcelHost) does.
''' </summary>
Public Class RibbonTests

    Private Shared ReadOnly SetupFolder As String = ExcelAddin.ThisAddIn.SetupDirectoryName

    Private Shared Function NewWorkbook() As Excel.Workbook
        Return Host.Excel.Workbooks.Add()
    End Function

    Private Shared Function Sheet(wb As Excel.Workbook, name As String) As Excel.Worksheet
        Return DirectCast(wb.Worksheets(name), Excel.Worksheet)
    End Function

    <Fact>
    Public Sub Startup_LabelsTheRibbonFromTheTranslationFile()
        Assert.Equal("Add SolidWorks Sheet", Host.Button("AddSolidWorksSheetButton").Label)
        Assert.Equal("Copy Address", Host.Button("CopyCellAddressButton").Label)
    End Sub

    <Fact>
    Public Sub AddCommandSheet_AddsTheSolidWorksSheetWithNamedHeaders()
        Dim wb = NewWorkbook()

        Host.Click("AddSolidWorksSheetButton")

        Dim commandSheet = Sheet(wb, "SolidWorks")
        Assert.Equal({"Command", "Object", "Value", "Status", "Comment", "Skip"},
                     {"A1", "B1", "C1", "D1", "E1", "F1"}.Select(Function(a) CStr(commandSheet.Range(a).Value)))
        Assert.Same(commandSheet, wb.Names.Item("AW_VALUE").RefersToRange.Worksheet)
        Assert.Equal("$C$1", wb.Names.Item("AW_VALUE").RefersToRange.Address)
        Assert.Equal(True, commandSheet.Range("1:1").Font.Bold)
    End Sub

    <Fact>
    Public Sub AddCommandSheet_Again_AddsAnUnnamedSheetAndLeavesTheNamesOnTheFirst()
        Dim wb = NewWorkbook()
        Host.Click("AddSolidWorksSheetButton")

        Host.Click("AddSolidWorksSheetButton")

        Dim second = DirectCast(wb.Worksheets(wb.Worksheets.Count), Excel.Worksheet)
        Assert.NotEqual("SolidWorks", second.Name)
        Assert.Equal("Command", second.Range("A1").Value)
        Assert.Same(Sheet(wb, "SolidWorks"), wb.Names.Item("AW_COMMAND").RefersToRange.Worksheet)
    End Sub

    <Fact>
    Public Sub AddNewList_Ok_AddsTheListSheetBeforeTheCommandSheet()
        Dim wb = NewWorkbook()
        Host.Click("AddSolidWorksSheetButton")
        Dim presenter As New ExcelAddin.AddNewListDialogPresenter(wb) With {.ItemCount = "3", .AddListBox = False}
        Dim result As Windows.Forms.DialogResult = Nothing
        AddHandler presenter.Closed, Sub(sender, e) result = e.Result

        DirectCast(presenter.OkCommand, ICommand).Execute(Nothing)

        Assert.Equal(Windows.Forms.DialogResult.OK, result)
        Dim list = Sheet(wb, "List1")
        Assert.Equal("List1", DirectCast(wb.Worksheets(2), Excel.Worksheet).Name)
        Assert.Equal("SolidWorks", DirectCast(wb.Worksheets(3), Excel.Worksheet).Name)
        Assert.Equal({"List1 1", "List1 2", "List1 3"}, {"A3", "A4", "A5"}.Select(Function(a) CStr(list.Range(a).Value)))
        Assert.Equal({10.0, 20.0, 30.0}, {"B3", "B4", "B5"}.Select(Function(a) CDbl(list.Range(a).Value)))
        Assert.Equal("=INDEX(R[1]C[0]:R[3]C[0],R1C1)", list.Range("B2").FormulaR1C1)
    End Sub

    <Fact>
    Public Sub AddNewList_WithListBox_PutsADropDownOnTheChosenSheet()
        Dim wb = NewWorkbook()
        Dim presenter As New ExcelAddin.AddNewListDialogPresenter(wb) With {
            .ListName = "Colors", .ItemCount = "4", .AddListBox = True, .AddListBoxToSheetIndex = 0}

        DirectCast(presenter.OkCommand, ICommand).Execute(Nothing)

        Dim dropDown = DirectCast(Sheet(wb, "Sheet1").DropDowns(1), Excel.DropDown)
        Assert.Equal("'Colors'!$A$3:$A$6", dropDown.ListFillRange)
        Assert.Equal("'Colors'!$A$1", dropDown.LinkedCell)
    End Sub

    ''' <summary>
    ''' The sheet offered for the drop-down lies behind the command sheet, which the dialog does not offer.
    ''' </summary>
    <Fact>
    Public Sub AddNewList_WithListBox_BehindTheCommandSheet_PutsTheDropDownOnTheChosenSheet()
        Dim wb = NewWorkbook()
        Host.Click("AddSolidWorksSheetButton")
        DirectCast(wb.Worksheets.Add(After:=Sheet(wb, "SolidWorks")), Excel.Worksheet).Name = "Data"
        Dim presenter As New ExcelAddin.AddNewListDialogPresenter(wb) With {
            .ListName = "Sizes", .ItemCount = "2", .AddListBox = True, .AddListBoxToSheetIndex = 1}
        Assert.Equal({"Sheet1", "Data"}, presenter.SheetNames)

        DirectCast(presenter.OkCommand, ICommand).Execute(Nothing)

        Dim dropDown = DirectCast(Sheet(wb, "Data").DropDowns(1), Excel.DropDown)
        Assert.Equal("'Sizes'!$A$3:$A$4", dropDown.ListFillRange)
        Assert.Equal(0, DirectCast(Sheet(wb, "Sizes").DropDowns(), Excel.DropDowns).Count)
    End Sub

    <Fact>
    Public Sub GoToFirstAndCommandPage_ActivateThoseSheets()
        Dim wb = NewWorkbook()
        Host.Click("AddSolidWorksSheetButton")
        wb.Worksheets.Add()

        Host.Click("GoToFirstPageButton")
        Assert.Equal("Sheet1", DirectCast(wb.ActiveSheet, Excel.Worksheet).Name)

        Host.Click("GoToSWPageButton")
        Assert.Equal("SolidWorks", DirectCast(wb.ActiveSheet, Excel.Worksheet).Name)
    End Sub

    <Fact>
    Public Sub RunSelectedRows_StartsTheCommandLineProgramAndHoldsTheRunButtonsUntilItEnds()
        Dim program = Path.Combine(SetupFolder, "AutomateWorksCommandLine.exe")
        LayScript(program, "echo ""$@"" > ""$0.args""; while [ ! -f ""$0.go"" ]; do sleep 0.1; done")
        Try
            NewWorkbook()
            Host.Click("AddSolidWorksSheetButton")

            Host.Click("RunSelectedRowsButton")

            WaitFor(Function() File.Exists(program & ".args"))
            Assert.Equal("-Mode RunConfigurator -SelectedRowsOnly True -ShowProgress", File.ReadAllText(program & ".args").Trim())
            Assert.False(Host.Button("RunButton").Enabled)
            File.WriteAllText(program & ".go", String.Empty)
            WaitFor(Function() Host.Button("RunButton").Enabled)
        Finally
            File.WriteAllText(program & ".go", String.Empty)
            WaitFor(Function() Host.Button("RunButton").Enabled)
            DeleteFiles(program, program & ".args", program & ".go")
        End Try
    End Sub

    <Fact>
    Public Sub Run_WithoutCommandSheet_StartsNothing()
        Dim program = Path.Combine(SetupFolder, "AutomateWorksCommandLine.exe")
        LayScript(program, "echo ""$@"" > ""$0.args""")
        Try
            NewWorkbook()

            Host.Click("RunButton")

            Assert.True(Host.Button("RunButton").Enabled)
            Assert.False(File.Exists(program & ".args"))
        Finally
            DeleteFiles(program, program & ".args")
        End Try
    End Sub

    <Fact>
    Public Sub SubmitJob_StartsTheWorker()
        Dim worker = Path.Combine(SetupFolder, "WorkerApplication.exe")
        LayScript(worker, "echo ""$@"" > ""$0.args""")
        Try
            NewWorkbook()
            Host.Click("AddSolidWorksSheetButton")

            Host.Click("SubmitJobButton")

            WaitFor(Function() File.Exists(worker & ".args") AndAlso File.ReadAllText(worker & ".args").Length > 0)
            Assert.Equal("-Mode SubmitJob", File.ReadAllText(worker & ".args").Trim())
        Finally
            DeleteFiles(worker, worker & ".args")
        End Try
    End Sub

    <Fact>
    Public Sub CopyButtons_PutTheSelectedCellsAddressExtensionAndControlOnTheClipboard()
        Dim cell = Sheet(NewWorkbook(), "Sheet1").Range("B2")
        cell.Value = 42
        cell.Select()

        Host.Click("CopyCellAddressButton")
        Assert.Equal("Sheet1!$B$2", Windows.Clipboard.GetText())

        Host.Click("CopyXamlExtensionButton")
        Assert.Equal("{aw:Double 'Sheet1!$B$2'}", Windows.Clipboard.GetText())

        Host.Click("CopyDefaultControlButton")
        Assert.Equal("<Label Content=""Sheet1!$B$2"" />" & Environment.NewLine &
                     "<TextBox Text=""{aw:Double 'Sheet1!$B$2'}"" />" & Environment.NewLine, Windows.Clipboard.GetText())
    End Sub

    <Fact>
    Public Sub CopyAddress_OfANamedCell_CopiesTheName()
        NewWorkbook()
        Host.Click("AddSolidWorksSheetButton")
        Host.Excel.ActiveWorkbook.Names.Item("AW_STATUS").RefersToRange.Select()

        Host.Click("CopyCellAddressButton")

        Assert.Equal("AW_STATUS", Windows.Clipboard.GetText())
    End Sub

    <Fact>
    Public Sub CopyExtension_OfOneRow_IsATransposedList()
        Sheet(NewWorkbook(), "Sheet1").Range("B1:D1").Select()

        Host.Click("CopyXamlExtensionButton")

        Assert.Equal("{aw:List 'Sheet1!$B$1:$D$1', Transpose=True}", Windows.Clipboard.GetText())
    End Sub

    <Fact>
    Public Sub CopyControl_OfAListAndACell_IsAComboBoxOverTheListWithTheCell()
        Sheet(NewWorkbook(), "Sheet1").Range("A1:A5,C1").Select()

        Host.Click("CopyDefaultControlButton")

        Assert.Equal("<Label Content=""Sheet1!$C$1"" />" & Environment.NewLine &
                     "<ComboBox ItemsSource=""{aw:List 'Sheet1!$A$1:$A$5'}"" Tag=""Sheet1!$C$1"" />" & Environment.NewLine,
                     Windows.Clipboard.GetText())
    End Sub

    <Fact>
    Public Sub Help_OpensTheHelpDocumentOfTheSetupFolder()
        Dim ribbon = ExcelAddin.Globals.Ribbons.Ribbon1
        ' The path holds a backslash: Mono's File.Exists reads it as part of one file name, its process start as a
        ' folder, so the document is laid both ways; the one started is a script that records its opening.
        Dim document = Path.Combine(SetupFolder, "Documentation", "AutomateWorks.chm")
        Directory.CreateDirectory(Path.GetDirectoryName(document))
        File.WriteAllText(ribbon.HelpDocumentPath, String.Empty)
        LayScript(document, "echo opened > ""$0.opened""")
        Try
            Host.Click("HelpButton")

            WaitFor(Function() File.Exists(document & ".opened"))
        Finally
            DeleteFiles(ribbon.HelpDocumentPath, document, document & ".opened")
            Directory.Delete(Path.GetDirectoryName(document))
        End Try
    End Sub

    <Fact>
    Public Sub ClosingTheLastWorkbook_DisablesTheWorkbookButtonsUntilAnotherOpens()
        For Each wb As Excel.Workbook In Host.Excel.Workbooks
            wb.Close(False)
        Next

        Assert.False(Host.Button("RunButton").Enabled)
        Assert.False(Host.Button("AddSolidWorksSheetButton").Enabled)
        Assert.True(Host.Button("HelpButton").Enabled)

        NewWorkbook()
        Assert.True(Host.Button("AddSolidWorksSheetButton").Enabled)
    End Sub

End Class
