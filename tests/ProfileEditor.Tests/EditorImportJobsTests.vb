Imports Microsoft.Win32
Imports SolbeLia.ObveVik
Imports SolbeLia.ProfileEditor
Imports Xunit

Partial Public Class EditorJobsTests

    <Fact>
    Public Sub ImportPrintSettingsNeedsModeSettings()
        Dim mode = OpenInEditor(CopyOfProfile("LegacyPrint.cwpx"))
        Dim printMode = mode.Profile.Root.AllSections.OfType(Of PrintModeSection)().Single()
        Dim menu = mode.Presenter.Root.FindPresenter(printMode).InternalCreateContextMenu()

        Dim failure = Assert.Throws(Of PrintSettingsImportException)(Sub() menu.Children.OfType(Of ImportPrintSettingsMenuItem)().Single().Execute(Nothing))

        Assert.Equal("Print mode based on mode settings has not been set.", failure.Message)
    End Sub

    ''' <summary>
    ''' The old version's settings export the sheets to DXF with a name suffix and keep the DXF sheet
    ''' (its name holds "DXF") out of that export.
    ''' </summary>
    <Fact>
    Public Sub ImportPrintSettingsKeepsTheDxfSheetOutOfTheDxfExport()
        Const settingsKey = "SOFTWARE\GarneRia Software\ObveVik 2007"
        Using print = Registry.CurrentUser.CreateSubKey(settingsKey & "\Print")
            For Each name In {"ExportSheets", "SheetsToDXFFile", "AddDxfDwgFileNameSuffix", "DxfDwgExcludeDxfSheet"}
                print.SetValue(name, "True")
            Next
            print.SetValue("DxfSheetContains", "*DXF*")
        End Using
        Try
            Dim mode = OpenInEditor(CopyOfProfile("LegacyPrint.cwpx"))
            Dim printMode = mode.Profile.Root.AllSections.OfType(Of PrintModeSection)().Single()
            printMode.Classifications = mode.Profile.Root.AllSections.OfType(Of ClassificationsSection)().First()
            Dim menu = mode.Presenter.Root.FindPresenter(printMode).InternalCreateContextMenu()

            menu.Children.OfType(Of ImportPrintSettingsMenuItem)().Single().Execute(Nothing)

            Dim dxf = mode.Profile.Root.AllSections.OfType(Of DxfOutputSection)().Single(Function(o) o.Name = "DXF")
            Assert.Equal("DXF", dxf.ExcludeSheetsFilter)
        Finally
            Registry.CurrentUser.DeleteSubKeyTree(settingsKey, False)
        End Try
    End Sub

End Class
