Imports System.IO
Imports SolbeLia.Interfaces.Application
Imports SolidWorks.Interop.sldworks
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

Public Class CommandLineTests

    ''' <summary>
    ''' AutomateWorksCommandLine.exe, as the Excel add-in's run button starts it, runs the active
    ''' workbook of the running Excel: with no Excel running there is nothing to run, and it exits
    ''' with a non-zero code.
    ''' </summary>
    <Fact>
    Public Sub CommandLineFailsWithoutARunningExcel()
        TestSetup.Initialize()
        TestSetup.RunningExcel = Nothing

        Assert.Equal(1, AutomateWorksCommandLine.Program.Run({"-Mode", "RunConfigurator", "-ShowProgress"}))
    End Sub

    ''' <summary>
    ''' The run button while SolidWorks runs the AutomateWorks add-in: the command line runs the active workbook's file
    ''' step itself and sends the CAD step to the add-in's RPC service, writes each step's state to its row, and exits
    ''' with 1 because the add-in's CAD session failed the CAD step.
    ''' </summary>
    <Fact>
    Public Sub CommandLineRunsStepsThroughTheAddInAndReportsAFailedStep()
        TestSetup.Initialize()
        Dim folder = TestSetup.NewFolder()
        Dim source = Path.Combine(folder, "part.txt")
        File.WriteAllText(source, "part")
        Dim configurator = TestSetup.WriteConfigurator(Path.Combine(folder, "run.xlsx"),
            {"CopyFile", source, Path.Combine(folder, "copy.txt")},
            {"OpenDocument", Path.Combine(folder, "bracket.sldprt")})
        TestSetup.RunningExcel = New Excel.Application()
        Dim sheet = DirectCast(TestSetup.RunningExcel.Workbooks.Open(configurator).Worksheets("SolidWorks"), Excel.Worksheet)
        Dim addIn As New TestSwAddin()
        Assert.True(addIn.ConnectToSW(New SldWorks(), 1), addIn.Failure?.ToString())
        Try
            Assert.Equal(1, AutomateWorksCommandLine.Program.Run({"-Mode", "RunConfigurator", "-ShowProgress"}))

            Assert.True(File.Exists(Path.Combine(folder, "copy.txt")))
            Assert.Equal({"Executed", "Failed"}, {CStr(sheet.Range("D2").Value), CStr(sheet.Range("D3").Value)})
            Assert.Contains("does not support OpenDocumentCommand", CStr(sheet.Range("E3").Value))
        Finally
            addIn.DisconnectFromSW()
            TestSetup.RunningExcel = Nothing
        End Try
    End Sub

End Class
