Imports Xunit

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

End Class
