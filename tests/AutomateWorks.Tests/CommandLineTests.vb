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
    ''' The run button while SolidWorks runs the AutomateWorks add-in: the command line sends the CAD steps to the
    ''' add-in's RPC service, whose CAD session opens the part, sets its custom property and saves it under a new name,
    ''' and exits with 0; a configurator whose step opens a missing file exits with 1 and shows the failure in its row.
    ''' </summary>
    <Fact>
    Public Sub CommandLineRunsCadStepsThroughTheAddIn()
        TestSetup.Initialize()
        Dim folder = TestSetup.NewFolder()
        Dim part = Path.Combine(folder, "bracket.SLDPRT")
        File.WriteAllText(part, String.Empty)
        TestSetup.RunningExcel = New Excel.Application()
        TestSetup.RunningExcel.Workbooks.Open(TestSetup.WriteConfigurator(Path.Combine(folder, "run.xlsx"),
            {"OpenDocument", part},
            {"SetCustomProperty", "Designer@@bracket", "J. Smith"},
            {"SaveDocumentAs", Path.Combine(folder, "bracket-2.SLDPRT")}))
        Dim addIn As New TestSwAddin()
        Assert.True(addIn.ConnectToSW(New SldWorks(), 1), addIn.Failure?.ToString())
        Try
            Assert.Equal(0, AutomateWorksCommandLine.Program.Run({"-Mode", "RunConfigurator", "-ShowProgress"}))
            Assert.Contains("J. Smith", File.ReadAllText(Path.Combine(folder, "bracket-2.SLDPRT")))

            Dim sheet = DirectCast(TestSetup.RunningExcel.Workbooks.Open(TestSetup.WriteConfigurator(Path.Combine(folder, "missing.xlsx"),
                {"OpenDocument", Path.Combine(folder, "missing.SLDPRT")})).Worksheets("SolidWorks"), Excel.Worksheet)
            Assert.Equal(1, AutomateWorksCommandLine.Program.Run({"-Mode", "RunConfigurator", "-ShowProgress"}))
            Assert.Equal("Failed", CStr(sheet.Range("D2").Value))
        Finally
            addIn.DisconnectFromSW()
            TestSetup.RunningExcel = Nothing
        End Try
    End Sub

End Class
