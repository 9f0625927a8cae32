Imports System.IO
Imports SolbeLia.PrinterSettings
Imports Xunit

Public Class PrinterSettingsTests

    Private Shared Function NewSettings(printerName As String) As PrinterSettings
        Dim settings As New PrinterSettings()
        settings.Add("Drawings")
        settings.Item("Drawings").PrinterName = printerName
        settings.Item("Drawings").RawKind = 8
        settings.Item("Drawings").Landscape = False
        Return settings
    End Function

    ' A COM caller sees only IPrinterSettings: it loads a saved file.
    <Fact>
    Public Sub ComCallerLoadsSavedSets()
        Dim file = Path.GetTempFileName()
        Using source = NewSettings("Plotter")
            Assert.True(source.Save(file))
        End Using

        Dim caller As IPrinterSettings = New PrinterSettings()
        Assert.True(caller.Load(file))
        Dim loaded = DirectCast(caller, PrinterSettings).Item("Drawings")
        Assert.Equal("Plotter", loaded.PrinterName)
        Assert.Equal(8, loaded.RawKind)
        Assert.False(loaded.Landscape)
        caller.Dispose()
    End Sub

    <Fact>
    Public Sub SetsRoundTripThroughAnXmlSection()
        Dim file = Path.GetTempFileName()
        IO.File.WriteAllText(file, "<Configuration><Other>1</Other><Printing /></Configuration>")
        Using source = NewSettings("Plotter")
            Assert.True(source.SaveXml(file, "Printing"))
        End Using

        Using target As New PrinterSettings()
            Assert.True(target.LoadXml(file, "Printing"))
            Assert.Equal("Plotter", target.Item("Drawings").PrinterName)
        End Using
        Assert.Contains("<Other>1</Other>", IO.File.ReadAllText(file))
    End Sub

    <Fact>
    Public Sub MissingXmlSectionKeepsCurrentSets()
        Dim file = Path.GetTempFileName()
        IO.File.WriteAllText(file, "<Configuration />")
        Using settings = NewSettings("Plotter")
            Assert.False(settings.LoadXml(file, "Printing"))
            Assert.Equal("Plotter", settings.Item("Drawings").PrinterName)
        End Using
    End Sub

End Class
