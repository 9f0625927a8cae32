Imports System.IO
Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.AutomateWorks
Imports Xunit

Public Class ConfiguratorTests

    Private Shared Function Cell(application As SolbeLia.AutomateWorks.Application, row As Integer, column As Integer) As Object
        Using range = application.GetConfiguratorWorkbook().GetRange(ExcelCommandSource.CommandSheetName, row, column)
            Return range.Value
        End Using
    End Function

    Private Shared Function HomeCommand(Of T)(application As SolbeLia.AutomateWorks.Application) As T
        Dim homeTab = application.Presenter.CommandTabs.Children.OfType(Of HomeTab)().Single()
        Return homeTab.Children.SelectMany(Function(group) group.Children).OfType(Of T)().Single()
    End Function

    ''' <summary>
    ''' The ribbon opens only spreadsheet files as configurators: a text file is turned away, a
    ''' workbook is run when opened for running and edited when opened for editing.
    ''' </summary>
    <Fact>
    Public Sub OpenConfiguratorTakesOnlySpreadsheetFiles()
        Dim folder = TestSetup.NewFolder()
        Dim configurator = TestSetup.WriteConfigurator(Path.Combine(folder, "open.xlsx"), {"Comment", "first step"})
        Dim application = TestHost.Start(Of AutomateWorksApplication)(ApplicationHostType.AddIn)

        Assert.False(HomeCommand(Of OpenConfiguratorForRunningCommand)(application).OpenConfigurator(Path.Combine(folder, "notes.txt")))
        Assert.Null(application.ConfiguratorFileName)

        Assert.True(HomeCommand(Of OpenConfiguratorForRunningCommand)(application).OpenConfigurator(configurator))
        Assert.IsType(Of RunMode)(application.ActiveMode)
        Assert.True(DirectCast(application.ActiveMode, RunMode).Wait(TimeSpan.FromSeconds(30)))

        Assert.True(HomeCommand(Of OpenConfiguratorForEditingCommand)(application).OpenConfigurator(configurator))
        Dim editing = DirectCast(application.ActiveMode.Presenter, LinkModePresenter)
        Assert.Equal("first step", editing.Commands.Single().Command.ObjectName)
        application.TerminateApplication()
    End Sub

    ''' <summary>
    ''' Running the command sheet: the file steps and the programs run in order, each step's state is
    ''' written to its status cell, and a program that exits with a non-zero code fails its step, with
    ''' the reason in the comment cell, while the steps after it still run.
    ''' </summary>
    <Fact>
    Public Sub RunWritesEachStepsStateToItsRow()
        Dim folder = TestSetup.NewFolder()
        Dim source = Path.Combine(folder, "part.txt")
        File.WriteAllText(source, "part")
        Dim obsolete = Path.Combine(folder, "obsolete.txt")
        File.WriteAllText(obsolete, "old")
        Dim configurator = TestSetup.WriteConfigurator(Path.Combine(folder, "run.xlsx"),
            {"CopyFile", source, Path.Combine(folder, "copy.txt")},
            {"DeleteFile", "", obsolete},
            {"RunExecutable", "/bin/sh", "-c 'exit 3'"},
            {"CopyFile", source, Path.Combine(folder, "after.txt")})
        Dim application = TestHost.Start(Of AutomateWorksApplication)(ApplicationHostType.AddIn)
        application.ConfiguratorFileName = configurator

        application.ActivateRunMode(False, True)
        Assert.True(DirectCast(application.ActiveMode, RunMode).Wait(TimeSpan.FromSeconds(30)))

        Assert.Equal({"Executed", "Executed", "Failed", "Executed"}, Enumerable.Range(2, 4).Select(Function(row) CStr(Cell(application, row, 4))))
        Assert.Contains("non-zero exit code", CStr(Cell(application, 4, 5)))
        Assert.True(File.Exists(Path.Combine(folder, "copy.txt")))
        Assert.False(File.Exists(obsolete))
        Assert.True(File.Exists(Path.Combine(folder, "after.txt")))
        application.TerminateApplication()
    End Sub

    ''' <summary>
    ''' The command line the Excel add-in hands to the CAD add-in's ExecuteCommand for its run buttons ends with the bare
    ''' switch "-ShowProgress": the run shows its progress.
    ''' </summary>
    <Fact>
    Public Sub RunCommandLineTakesTheBareShowProgressSwitch()
        Dim folder = TestSetup.NewFolder()
        Dim application = TestHost.Start(Of AutomateWorksApplication)(ApplicationHostType.AddIn)
        application.ConfiguratorFileName = TestSetup.WriteConfigurator(Path.Combine(folder, "progress.xlsx"), {"Comment", "first step"})

        application.ExecuteCommand("-Mode RunConfigurator -ShowProgress")

        Dim run = Assert.IsType(Of RunMode)(application.ActiveMode)
        Assert.True(run.ShowProgress)
        Assert.True(run.Wait(TimeSpan.FromSeconds(30)))
        application.TerminateApplication()
    End Sub

    ''' <summary>
    ''' Cancelling a run kills the program that is running and runs no further step.
    ''' </summary>
    <Fact>
    Public Sub CancelStopsTheRunningProgram()
        Dim folder = TestSetup.NewFolder()
        Dim source = Path.Combine(folder, "part.txt")
        File.WriteAllText(source, "part")
        Dim configurator = TestSetup.WriteConfigurator(Path.Combine(folder, "cancel.xlsx"),
            {"RunExecutable", "/bin/sleep", "30"},
            {"CopyFile", source, Path.Combine(folder, "never.txt")})
        Dim application = TestHost.Start(Of AutomateWorksApplication)(ApplicationHostType.AddIn)
        application.ConfiguratorFileName = configurator
        application.ActivateRunMode(False, False)
        Dim run = DirectCast(application.ActiveMode, RunMode)
        Threading.Thread.Sleep(1000)

        run.Cancel()

        Assert.True(run.Wait(TimeSpan.FromSeconds(10)))
        Assert.Equal("Failed", CStr(Cell(application, 2, 4)))
        Assert.Null(Cell(application, 3, 4))
        Assert.False(File.Exists(Path.Combine(folder, "never.txt")))
        application.TerminateApplication()
    End Sub

    ''' <summary>
    ''' Editing a step in the link mode: its editor reads the step, and saving writes the edited
    ''' object and value back to the step's row.
    ''' </summary>
    <Fact>
    Public Sub EditedStepIsSavedToItsRow()
        Dim folder = TestSetup.NewFolder()
        Dim configurator = TestSetup.WriteConfigurator(Path.Combine(folder, "edit.xlsx"),
            {"Comment", "first step"},
            {"SetRangeValue", "Width", "20"})
        Dim application = TestHost.Start(Of AutomateWorksApplication)(ApplicationHostType.AddIn)
        application.ConfiguratorFileName = configurator
        application.ActivateLinkMode()
        Dim link = DirectCast(application.ActiveMode.Presenter, LinkModePresenter)

        link.SelectedCommand = link.Commands(1)
        Dim editor = DirectCast(link.SelectedCommand.Editor, SetRangeValueCommandEditor)
        Assert.Equal("Width", editor.RangeName)
        editor.RangeName = "Height"
        editor.NewValue = "25"
        link.SelectedCommand.Save()

        Assert.Equal("Height", Cell(application, 3, 2))
        Assert.Equal(25.0, Cell(application, 3, 3))
        application.TerminateApplication()
    End Sub

End Class
