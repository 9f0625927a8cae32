Imports System.IO
Imports System.Threading
Imports SolbeLia.ObveVik
Imports Xunit

Namespace J3

    ''' <summary>
    ''' Print mode's batch export (job 7): the per-document PDF outputs, combined into one PDF through
    ''' the PDF library stand-in, and a stopped batch taken up again from its file. The print mode is
    ''' activated by the application as the program does; the batch runs in its process state.
    ''' </summary>
    Public Class BatchExportTests

        Private Const PdfOutputId As String = "6d1b2c4e-0b7a-4c55-9d0e-0d6a4f1a1203"
        Private Const CombinedOutputId As String = "6d1b2c4e-0b7a-4c55-9d0e-0d6a4f1a1204"

        Private Shared Function StartPrintMode() As PrintMode
            Dim app = TestHost.Start("J3.cwpx")
            Dim section = app.Profile.Root.FindChild(Of PrintModeSection)("6d1b2c4e-0b7a-4c55-9d0e-0d6a4f1a1201")
            app.ActivateMode(app.AvailableModes.First(Function(m) m.ModeType Is GetType(PrintMode)), section)
            Return DirectCast(app.ActiveMode, PrintMode)
        End Function

        ''' <summary>A PDF of the given number of pages, each page as wide as given.</summary>
        Private Shared Function WritePdf(fileName As String, pages As Integer, width As Double) As String
            Using document As New PdfSharp.Pdf.PdfDocument()
                For i = 1 To pages
                    document.AddPage().Width = PdfSharp.Drawing.XUnit.FromPoint(width)
                Next
                document.Save(fileName)
            End Using
            Return fileName
        End Function

        ''' <summary>
        ''' The export step of a document whose PDF a stopped run has already written.
        ''' </summary>
        Private Shared Function ExportedDocument(pdfFile As String) As ExportBatchProcessStep
            Return New ExportBatchProcessStep With {
                .Name = Path.GetFileNameWithoutExtension(pdfFile),
                .DateStarted = Date.Now, .DateCompleted = Date.Now,
                .Steps = {New ExportPdfBatchProcessStep With {.DefinitionRef = PdfOutputId, .TargetFileName = pdfFile, .DateStarted = Date.Now, .DateCompleted = Date.Now}}}
        End Function

        ' Job 7: a batch that stopped after the documents' PDFs is taken up again from its file: the
        ' finished documents are not done again, and the combined PDF takes in their PDFs in name order.
        <Fact>
        Public Sub AStoppedBatchIsResumedAndCombinesThePdfsOfTheDocumentsItHadExported()
            Dim mode = StartPrintMode()
            Dim folder = TestHost.NewFolder()
            Dim second = WritePdf(Path.Combine(folder, "B-200.pdf"), 2, 200)
            Dim first = WritePdf(Path.Combine(folder, "A-100.pdf"), 1, 100)
            Dim combined = Path.Combine(folder, "Drawings.pdf")
            Dim stopped As New BatchExport With {
                .FullPath = Path.Combine(folder, "BatchExport-1.xml"),
                .BatchProfileRef = "6d1b2c4e-0b7a-4c55-9d0e-0d6a4f1a1202",
                .Started = Date.Now,
                .Steps = {ExportedDocument(second), ExportedDocument(first),
                          New CombinePdfFilesBatchProcessStep With {.DefinitionRef = CombinedOutputId, .TargetFileName = combined}}}
            stopped.Save()

            Dim batch = BatchExport.Deserialize(stopped.FullPath)
            Dim presenter = DirectCast(mode.Presenter, PrintModePresenter)
            Dim process = DirectCast(presenter.CreateProcessStatePresenter(), PrintModeProcessStatePresenter)

            Assert.True(process.Run(batch, mode, Nothing, CancellationToken.None))

            Using result = PdfSharp.Pdf.IO.PdfReader.Open(combined, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import)
                Assert.Equal(3, result.PageCount)
                Assert.Equal(100, CInt(result.Pages(0).Width.Point))
                Assert.Equal(200, CInt(result.Pages(1).Width.Point))
            End Using
            Dim saved = BatchExport.Deserialize(stopped.FullPath)
            Assert.True(saved.IsCompleted)
            Assert.True(saved.Steps.All(Function(s) s.IsCompleted))
            Assert.All(process.BatchProcess.Items, Sub(p) Assert.Equal(BatchProcessStepStatus.Completed, p.Status))
        End Sub

        ' A step that fails stops the batch and is recorded in its file with the error; taken up
        ' again, the batch does the failed step once more and finishes.
        <Fact>
        Public Sub AFailedStepStopsTheBatchWhichFinishesWhenTakenUpAgain()
            Dim mode = StartPrintMode()
            Dim presenter = DirectCast(mode.Presenter, PrintModePresenter)
            Dim folder = TestHost.NewFolder()
            Dim broken = Path.Combine(folder, "A.pdf")
            File.WriteAllText(broken, "not a PDF")
            Dim combined = Path.Combine(folder, "Drawings.pdf")
            Dim batch As New BatchExport With {
                .FullPath = Path.Combine(folder, "BatchExport-1.xml"),
                .Steps = {ExportedDocument(broken),
                          New CombinePdfFilesBatchProcessStep With {.DefinitionRef = CombinedOutputId, .TargetFileName = combined}}}

            Dim firstRun = DirectCast(presenter.CreateProcessStatePresenter(), PrintModeProcessStatePresenter)
            Assert.False(firstRun.Run(batch, mode, Nothing, CancellationToken.None))

            Dim stopped = BatchExport.Deserialize(batch.FullPath)
            Assert.True(stopped.IsFailed)
            Assert.False(stopped.IsCompleted)
            Assert.True(stopped.Steps(1).IsFailed)
            Assert.False(String.IsNullOrEmpty(stopped.Steps(1).ErrorMessage))
            Assert.Equal(BatchProcessStepStatus.Failed, firstRun.BatchProcess.Items.Last().Status)
            Assert.False(File.Exists(combined))

            WritePdf(broken, 1, 100)
            Dim secondRun = DirectCast(presenter.CreateProcessStatePresenter(), PrintModeProcessStatePresenter)
            Assert.True(secondRun.Run(stopped, mode, Nothing, CancellationToken.None))

            Dim finished = BatchExport.Deserialize(batch.FullPath)
            Assert.True(finished.IsCompleted)
            Assert.False(finished.IsFailed)
            Assert.True(File.Exists(combined))
        End Sub

        ' A step that failed in an earlier run and now succeeds is recorded as started and completed, no longer as failed.
        <Fact>
        Public Sub AStepThatFailedBeforeAndNowSucceedsIsNoLongerFailed()
            Dim mode = StartPrintMode()
            Dim folder = TestHost.NewFolder()
            Dim batch As New BatchExport With {
                .FullPath = Path.Combine(folder, "BatchExport-1.xml"),
                .Steps = {ExportedDocument(WritePdf(Path.Combine(folder, "A.pdf"), 1, 100)),
                          New CombinePdfFilesBatchProcessStep With {.DefinitionRef = CombinedOutputId, .TargetFileName = Path.Combine(folder, "Drawings.pdf"), .DateFailed = Date.Now}}}
            Dim process = DirectCast(DirectCast(mode.Presenter, PrintModePresenter).CreateProcessStatePresenter(), PrintModeProcessStatePresenter)

            Assert.True(process.Run(batch, mode, Nothing, CancellationToken.None))

            Dim combine = BatchExport.Deserialize(batch.FullPath).Steps(1)
            Assert.True(combine.IsCompleted)
            Assert.False(combine.IsFailed)
            Assert.True(combine.DateStarted.HasValue)
        End Sub

    End Class

End Namespace
