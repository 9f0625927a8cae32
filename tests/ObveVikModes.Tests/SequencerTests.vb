Imports System.IO
Imports SolbeLia.ObveVik
Imports Xunit

Public Class SequencerTests

    <Fact>
    Public Sub CopySequencer_ResolvesARelativeTargetAgainstTheWorkingDirectoryAndConvertsTheSwitches()
        Dim sequencer As New CopyModeSequencer(Nothing)

        sequencer.Initialize(New Dictionary(Of String, Object) From {
            {"SourceDocument", "C:\Projects\Main.SLDASM"},
            {"TargetDirectory", "Copies"},
            {"IncludeReferencedDocuments", "True"}})

        Assert.Equal("C:\Projects\Main.SLDASM", sequencer.SourceDocumentPath)
        Assert.Equal(Directory.GetCurrentDirectory() & Path.DirectorySeparatorChar & "Copies", sequencer.TargetDirectoryName)
        Assert.True(sequencer.IncludeReferencedDocuments.Value)
        ' Switches not given stay unset, so the mode keeps its own value.
        Assert.False(sequencer.OpenCopiedDocument.HasValue)
        Assert.Null(sequencer.ProfilePath)
    End Sub

    <Fact>
    Public Sub ExportSequencer_TakesNoMandatoryParameters()
        Dim sequencer As New ExportModeSequencer(Nothing)

        sequencer.Initialize(New Dictionary(Of String, Object) From {{"Profile", "Export.cwpx"}})

        Assert.Null(sequencer.SourceDocumentPath)
        Assert.Equal("Export.cwpx", sequencer.ProfilePath)
    End Sub

End Class
