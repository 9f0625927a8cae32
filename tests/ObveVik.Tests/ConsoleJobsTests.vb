Imports System.IO
Imports System.Threading
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.ObveVik
Imports Xunit

''' <summary>
''' The core's jobs on the application as ObveVikCommandLine's Run creates it (a console host and its
''' services, documents read through the Document Manager stand-in), on files the tests make.
''' </summary>
Public Class ConsoleJobsTests

    ''' <summary>
    ''' The application as Run creates and starts it, with the profile of Data loaded.
    ''' </summary>
    Private Shared Function Start(profile As String) As SolbeLia.ObveVik.Application
        Dim host As New ObveVikCommandLine.ConsoleHost()
        Dim application As New SolbeLia.ObveVik.Application(host)
        host.Application = application
        host.InitializeServices()
        application.InitializeApplication()
        application.ActivateProfile(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", profile), False, True)
        Return application
    End Function

    ''' <summary>
    ''' The properties mode of the profile, begun behind the licence check (the stand-ins refuse it, so the console
    ''' refuses the mode): made and activated as a licensed activation makes it.
    ''' </summary>
    Private Shared Function PropertiesModeOf(application As SolbeLia.ObveVik.Application) As PropertiesMode
        Dim mode As New PropertiesMode(application)
        mode.Activate({application.Profile.Root.FindChildren(Of PropertiesModeSection)().Single()})
        Return mode
    End Function

    ''' <summary>The properties mode begun behind the licence check, left active where the console refuses it.</summary>
    Private Shared Function ActivePropertiesModeOf(application As SolbeLia.ObveVik.Application) As PropertiesMode
        Dim mode = PropertiesModeOf(application)
        GetType(SolbeLia.Library.Application.ApplicationBase).GetField("_activeMode", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(application, mode)
        Return mode
    End Function

    ''' <summary>A part with a part number and a description, in a folder of its own unless one is given.</summary>
    Private Shared Function WritePart(Optional folder As String = Nothing, Optional name As String = "Bracket", Optional partNo As String = "100-001") As FileInfo
        If folder Is Nothing Then folder = Path.Combine(Path.GetTempPath(), "obvevik-console-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim part = Path.Combine(folder, name & ".sldprt")
        File.WriteAllText(part, <SwDMDocument activeConfiguration="Default">
                                    <Property name="Description" type="swDmCustomInfoText" value=<%= name %>/>
                                    <Property name="PartNo" type="swDmCustomInfoText" value=<%= partNo %>/>
                                    <Configuration name="Default"/>
                                </SwDMDocument>.ToString())
        Return New FileInfo(part)
    End Function

    ''' <summary>A pump assembly of two parts, Impeller and Casing, in a folder of its own.</summary>
    Private Shared Function WriteAssembly() As FileInfo
        Dim impeller = WritePart(name:="Impeller", partNo:="200-001")
        Dim casing = WritePart(impeller.DirectoryName, "Casing", "200-002")
        Dim assembly = Path.Combine(impeller.DirectoryName, "Pump.sldasm")
        File.WriteAllText(assembly, <SwDMDocument activeConfiguration="Default">
                                        <Property name="Description" type="swDmCustomInfoText" value="Pump"/>
                                        <Property name="PartNo" type="swDmCustomInfoText" value="200-000"/>
                                        <Configuration name="Default">
                                            <Component name="Impeller-1" path=<%= impeller.FullName %> configuration="Default"/>
                                            <Component name="Casing-1" path=<%= casing.FullName %> configuration="Default"/>
                                        </Configuration>
                                    </SwDMDocument>.ToString())
        Return New FileInfo(assembly)
    End Function

    ' The table of the properties mode, filled from an assembly (its row, then its
    ' components'), exported to CSV, XML (no decimal separator given) and a spreadsheet. Under Mono each export stops
    ' where the exporter's pre-process step names WF4 (System.Activities), which Mono lacks; the table the exporters
    ' write is checked.
    <Fact>
    Public Sub ExportTable_FillsTheTableOfTheAssemblyAndExportsItToCsvXmlAndXlsx()
        Dim application = Start("Tables.cwpx")
        Dim assembly = WriteAssembly()
        ' The console refuses the properties mode ExportTable asks for; the one begun behind the check stays active.
        ActivePropertiesModeOf(application)

        For Each export In {"Csv", "Xml", "Xlsx"}
            Dim target = Path.Combine(assembly.DirectoryName, "Parts." & export.ToLower())
            Dim result = application.ExportTable(CancellationToken.None, "Props", "Parts", export, Path.GetFileName(target), assembly, assembly.Directory).Result
            If TypeOf result.Exception Is FileNotFoundException AndAlso result.Exception.Message.Contains("System.Activities") Then Continue For
            Assert.True(result.Result)
            Assert.True(File.Exists(target))
        Next

        Dim grid = DirectCast(application.ActiveMode, PropertiesMode).Presenter.TableViewPresenter.Tabs.Single().ContentPresenter
        Assert.Equal({"200-000 Pump", "200-001 Impeller", "200-002 Casing"},
                     grid.EnumerateItems().Select(Function(row) String.Join(" ", grid.Columns.Values.Select(Function(c) CStr(row.ColumnValue(c.Id))))))
    End Sub

    ' -Mode with -Document: the properties mode shows the document the standalone sequencer opens
    ' after the mode (the console refuses the mode; the one begun behind the check stays active).
    <Fact>
    Public Sub StandaloneSequencer_ShowsTheDocumentItOpensInThePropertiesMode()
        Dim application = Start("Tables.cwpx")
        Dim mode = ActivePropertiesModeOf(application)
        Dim args = {"-Mode", "Props", "-Document", WritePart().FullName}
        Dim sequencer = ObveVikCommandLine.Program.CreateSequencer(application, args)
        sequencer.Initialize(ObveVikCommandLine.Program.ParseArguments(args))
        sequencer.Start()
        application.RunPendingTasks()

        Assert.Equal("Bracket", mode.SelectedItem.Variable("Description").Value)
    End Sub

    ' A format variable joins the values of the variables it names, and follows an edit of one.
    <Fact>
    Public Sub FormatVariable_JoinsTheValuesItNames()
        Dim application = Start("Tables.cwpx")
        Dim part = WritePart()
        Dim mode = PropertiesModeOf(application)
        mode.SetActiveDocument(part.FullName, Nothing, True)

        Dim item = mode.SelectedItem
        Dim label = item.Variable("Label")
        item.Variable("PartNo").Value = "100-002"

        Assert.Equal("100-002-Bracket", label.Value)
    End Sub

    ' An inline custom expression reads the item's variables by their names. Code runs the
    ' custom expression that ExprRule holds (empty at first), once ExprRule is edited and applied.
    <Fact>
    Public Sub CustomExpression_JoinsTheValuesItNames()
        Dim application = Start("CustomExpression.cwpx")
        Dim mode = PropertiesModeOf(application)
        Dim part = WritePart()
        mode.SetActiveDocument(part.FullName, Nothing, True)

        Dim item = mode.SelectedItem
        Dim label = item.Variable("Label")
        Dim code = item.Variable("Code")
        item.Variable("PartNo").Value = "100-002"

        Assert.Equal("Bracket 100-002", label.Value)

        item.Variable("ExprRule").Value = "PartNo + ""+"" + Description"
        mode.ApplyChanges()
        Assert.Equal("100-002+Bracket", code.Value)
        Assert.Equal("100-002+Bracket", XDocument.Load(part.FullName).<SwDMDocument>.<Property>.Single(Function(p) p.@name = "Code").@value)
    End Sub

End Class
