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

    ''' <summary>A part with a part number and a description, in a folder of its own.</summary>
    Private Shared Function WritePart() As FileInfo
        Dim folder = Path.Combine(Path.GetTempPath(), "obvevik-console-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim part = Path.Combine(folder, "Bracket.sldprt")
        File.WriteAllText(part, <SwDMDocument activeConfiguration="Default">
                                    <Property name="Description" type="swDmCustomInfoText" value="Bracket"/>
                                    <Property name="PartNo" type="swDmCustomInfoText" value="100-001"/>
                                    <Configuration name="Default"/>
                                </SwDMDocument>.ToString())
        Return New FileInfo(part)
    End Function

    ' Issue 26 item 7: the table of the properties mode, filled from the document, exported to CSV, XML and a
    ' spreadsheet. Under Mono each export stops where the exporter's pre-process step names WF4 (System.Activities),
    ' which Mono lacks; the table the exporters write is checked.
    <Fact>
    Public Sub ExportTable_FillsTheTableOfTheDocumentAndExportsItToCsvXmlAndXlsx()
        Dim application = Start("Tables.cwpx")
        Dim part = WritePart()
        ' The console refuses the properties mode ExportTable asks for; the one begun behind the check stays active.
        GetType(SolbeLia.Library.Application.ApplicationBase).GetField("_activeMode", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(application, PropertiesModeOf(application))

        For Each export In {"Csv", "Xml", "Xlsx"}
            Dim target = Path.Combine(part.DirectoryName, "Parts." & export.ToLower())
            Dim result = application.ExportTable(CancellationToken.None, "Props", "Parts", export, Path.GetFileName(target), part, part.Directory).Result
            If TypeOf result.Exception Is FileNotFoundException AndAlso result.Exception.Message.Contains("System.Activities") Then Continue For
            Assert.True(result.Result)
            Assert.True(File.Exists(target))
        Next

        Dim grid = DirectCast(application.ActiveMode, PropertiesMode).Presenter.TableViewPresenter.Tabs.Single().ContentPresenter
        Dim row = grid.Items.Single()
        Assert.Equal({"100-001", "Bracket"}, grid.Columns.Values.Select(Function(c) CStr(row.ColumnValue(c.Id))))
    End Sub

    ' Issue 26 item 8: a format variable joins the values of the variables it names, and follows an edit of one.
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

    ' Issue 30 item 5: an inline custom expression reads the item's variables by their names.
    <Fact>
    Public Sub CustomExpression_JoinsTheValuesItNames()
        Dim application = Start("CustomExpression.cwpx")
        Dim mode = PropertiesModeOf(application)
        mode.SetActiveDocument(WritePart().FullName, Nothing, True)

        Dim item = mode.SelectedItem
        Dim label = item.Variable("Label")
        item.Variable("PartNo").Value = "100-002"

        Assert.Equal("Bracket 100-002", label.Value)
    End Sub

End Class
