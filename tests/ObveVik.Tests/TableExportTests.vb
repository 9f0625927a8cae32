Imports System.IO
Imports System.Threading
Imports SolbeLia.ObveVik
Imports Xunit

Namespace J3

    ''' <summary>
    ''' Exporting a table of a properties mode (job 6) through Application.ExportTable, as the
    ''' AutomateWorks ExportTable command and the table's export command start it. The export of a
    ''' filled table is in ConsoleJobsTests.
    ''' </summary>
    Public Class TableExportTests

        Private Const CsvExportId As String = "6d1b2c4e-0b7a-4c55-9d0e-0d6a4f1a1103"

        ' Job 6: the export is found by its id anywhere in the profile; the properties mode of its
        ' table is activated and reads the active document, of which there is none here.
        <Fact>
        Public Sub ExportTable_FindsTheExportByIdAndActivatesTheModeOfItsTable()
            Dim app = TestHost.Start("J3.cwpx")

            Dim result = app.ExportTable(CancellationToken.None, Nothing, Nothing, CsvExportId, Nothing, Nothing, Nothing).Result

            Assert.False(result.Result)
            Dim mode = Assert.IsType(Of PropertiesMode)(app.ActiveMode)
            Assert.Equal("Props", mode.ModeSection.Name)
            Assert.Contains("No active document to export.", DirectCast(app.Host, TestHost).Errors)
        End Sub

        ' A missing document, a table the mode lacks or an export the table lacks ends the export
        ' before any mode is activated.
        <Fact>
        Public Sub ExportTable_RefusesWhatTheProfileOrTheDiskDoesNotHave()
            Dim app = TestHost.Start("J3.cwpx")
            Dim folder = New DirectoryInfo(TestHost.NewFolder())
            Dim document = New FileInfo(Path.Combine(folder.FullName, "Part1.SLDPRT"))

            Assert.False(app.ExportTable(CancellationToken.None, "Props", "Parts", "Csv", "out.csv", document, folder).Result.Result)
            File.WriteAllText(document.FullName, String.Empty)
            document.Refresh()
            Assert.False(app.ExportTable(CancellationToken.None, "Props", "Assemblies", "Csv", "out.csv", document, folder).Result.Result)
            Assert.False(app.ExportTable(CancellationToken.None, "Props", "Parts", "Xml", "out.csv", document, folder).Result.Result)

            Assert.Null(app.ActiveMode)
            Assert.Equal({"Unable to export document Part1.SLDPRT: File not found.",
                          "Table view with name Assemblies not found.",
                          "Export with name Xml not found."}, DirectCast(app.Host, TestHost).Errors)
        End Sub

    End Class

End Namespace
