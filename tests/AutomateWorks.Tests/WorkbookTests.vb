Imports System.ComponentModel
Imports System.IO
Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.AutomateWorks
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

Public Class WorkbookTests

    ''' <summary>
    ''' A workbook with a named input cell "Width" (B2 = 20) on its first sheet.
    ''' </summary>
    Private Shared Function WriteInputWorkbook(fileName As String) As String
        Dim excel As New Excel.Application()
        Dim workbook = excel.Workbooks.Add()
        Dim sheet = DirectCast(workbook.Worksheets(1), Excel.Worksheet)
        sheet.Name = "Inputs"
        sheet.Range("B2").Value = 20
        sheet.Range("B2").Name = "Width"
        workbook.SaveAs(fileName)
        workbook.Close(False)
        Return fileName
    End Function

    ''' <summary>
    ''' The spreadsheet adapter starts its own Excel when none runs, opens a workbook once however
    ''' often it is asked for, refuses a workbook of the same name from another folder, writes rows
    ''' and reads them back as a list range, and reads named cells.
    ''' </summary>
    <Fact>
    Public Sub AdapterOpensWorkbooksOnceAndReadsAndWritesRanges()
        TestSetup.Initialize()
        Dim first = WriteInputWorkbook(Path.Combine(TestSetup.NewFolder(), "inputs.xlsx"))
        Dim second = WriteInputWorkbook(Path.Combine(TestSetup.NewFolder(), "inputs.xlsx"))
        Using adapter As New ExcelAdapter()
            adapter.StartUp(False)
            Assert.Equal(ConnectionState.ConnectedViaProcess, adapter.ConnectionState)

            Dim workbook = adapter.GetWorkbook(first)
            Assert.Same(workbook, adapter.GetWorkbook(first))
            Assert.Throws(Of WorkbookAlreadyOpenedFromDifferentLocationException)(Function() adapter.GetWorkbook(second))

            workbook.WriteRows("Inputs", 4, 1, New List(Of Object()) From {New Object() {"a", 1}, New Object() {"b", 2}})
            Dim rows = DirectCast(workbook.GetRange("Inputs!A4:B5", False), IListRange).Value.Cast(Of Object())().ToList()
            Assert.Equal({"a", "b"}, rows.Select(Function(row) row(0)))
            Assert.Equal({1.0, 2.0}, rows.Select(Function(row) row(1)))
            Assert.Equal(20.0, DirectCast(workbook.GetRange("Width", False), ISingleCellRange).Value)
            adapter.ShutDown()
        End Using
    End Sub

    ''' <summary>
    ''' With an Excel running in the session the adapter attaches to it and finds its active workbook.
    ''' </summary>
    <Fact>
    Public Sub AdapterAttachesToTheRunningExcel()
        TestSetup.Initialize()
        Dim running As New Excel.Application()
        Dim book = running.Workbooks.Open(WriteInputWorkbook(Path.Combine(TestSetup.NewFolder(), "running.xlsx")))
        TestSetup.RunningExcel = running
        Try
            Using adapter As New ExcelAdapter()
                adapter.StartUp(False)

                Assert.Equal(ConnectionState.ConnectedToObject, adapter.ConnectionState)
                Assert.Equal(book.FullName, adapter.GetActiveWorkbook().FileName)
            End Using
        Finally
            TestSetup.RunningExcel = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Once shut down, the adapter no longer reports a connection.
    ''' </summary>
    <Fact>
    Public Sub AdapterIsDisconnectedAfterShutDown()
        TestSetup.Initialize()
        Using adapter As New ExcelAdapter()
            adapter.StartUp(False)
            adapter.ShutDown()

            Assert.Equal(ConnectionState.Disconnected, adapter.ConnectionState)
        End Using
    End Sub

    ''' <summary>
    ''' An author's form reaches the workbook through a workbook presenter: the named cell it is bound
    ''' to reads the cell, and a change made to the cell elsewhere is reported to it.
    ''' </summary>
    <Fact>
    Public Sub FormRangeFollowsItsNamedCell()
        Dim fileName = WriteInputWorkbook(Path.Combine(TestSetup.NewFolder(), "form.xlsx"))
        Dim application = TestHost.Start(Of AutomateWorksApplication)(ApplicationHostType.AddIn)
        Using presenter As New WorkbookPresenter(application.Presenter)
            presenter.FileName = fileName
            Dim width = DirectCast(presenter.Workbook.GetRange("Width", False), ISingleCellRange)
            Dim changes As New List(Of String)
            AddHandler width.PropertyChanged, Sub(sender, e) changes.Add(e.PropertyName)
            Assert.Equal(20.0, width.Value)

            DirectCast(presenter.Workbook.GetRange("Inputs!B2", False), ISingleCellRange).Value = 35

            Assert.Equal({"Value"}, changes)
            Assert.Equal(35.0, width.Value)
        End Using
        application.TerminateApplication()
    End Sub

    ''' <summary>
    ''' An author's form runs the command sheet of its workbook through the workbook presenter; the
    ''' steps run in the background and their states land in their rows.
    ''' </summary>
    <Fact>
    Public Sub AuthorFormRunsItsCommandSheet()
        Dim folder = TestSetup.NewFolder()
        Dim source = Path.Combine(folder, "part.txt")
        File.WriteAllText(source, "part")
        Dim fileName = TestSetup.WriteConfigurator(Path.Combine(folder, "form-run.xlsx"), {"CopyFile", source, Path.Combine(folder, "copy.txt")})
        Dim application = TestHost.Start(Of AutomateWorksApplication)(ApplicationHostType.AddIn)
        Using presenter As New WorkbookPresenter(application.Presenter)
            presenter.FileName = fileName

            presenter.Run(ExcelCommandSource.CommandSheetName)

            Dim status = DirectCast(presenter.Workbook.GetRange(ExcelCommandSource.CommandSheetName, 2, 4), ISingleCellRange)
            Dim deadline = DateTime.Now.AddSeconds(30)
            While status.Value Is Nothing AndAlso DateTime.Now < deadline
                Threading.Thread.Sleep(50)
            End While
            Assert.Equal("Executed", status.Value)
            Assert.True(File.Exists(Path.Combine(folder, "copy.txt")))
        End Using
        application.TerminateApplication()
    End Sub

End Class
