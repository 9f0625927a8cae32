' Merges PDFs into TargetFileName in a fixed order. Fixed files marked InsertOrder.Before come
' first. Next come the PDFs that earlier export steps recorded under "PdfFiles" for each output
' named in IncludedPdfOutputs. Fixed files marked After come last. The merge is saved to a
' uniquely named temporary file in the target directory and then moved over the target. When
' purging is enabled, the consumed exported files are queued in "CombinedPdfFilesToDelete" for
' DeleteCombinedPdfFilesBatchProcessStep.
Imports System.IO
Imports Syncfusion.Pdf

Namespace SolbeLia.ObveVik
 Public Class CombinePdfFilesBatchProcessStep
  Inherits ExportDocumentBatchProcessStep

#Region "Methods"

  Public Overrides Function ToString() As String
   Return $"Combine PDF files to {Path.GetFileName(Me.TargetFileName)}"
  End Function

  Public Overrides Sub DoExecute(context As BatchProcessExecutionContext, token As Threading.CancellationToken)
   Dim inputStreams As New List(Of FileStream)
   Dim targetDirectory = IO.Path.GetDirectoryName(TargetFileName)
   Dim temporaryPdf As String
   Dim temporaryPdfFullName As String
   ' Generates GUID names until one is not already present, so the temporary file never overwrites
   ' an existing file next to the target.
   Do
    temporaryPdf = $"{Guid.NewGuid.ToString}.pdf"
    temporaryPdfFullName = Path.Combine(targetDirectory, temporaryPdf)
   Loop While IO.File.Exists(temporaryPdfFullName)
   Dim outputSection As CombinedPdfOutputSection

   Try
    outputSection = CType(Me.Definition(context), CombinedPdfOutputSection)
    'Get all the FileInfo objects into this list
    Dim combineFiles As New List(Of FileInfo)

    Using pdfDocument As New PdfDocument
     For Each fileSection In outputSection.FindChildren(Of PdfFileSection)(Function(o) o.InsertOrder = InsertOrder.Before)
      If IO.File.Exists(fileSection.FullPath) Then _
inputStreams.Add(New FileStream(fileSection.FullPath, FileMode.Open, FileAccess.Read))
     Next
     ' files refers to the same list that is filled below, so it sees the added entries and keeps
     ' their recorded order unless name ordering replaces it.
     Dim files As IEnumerable(Of FileInfo) = combineFiles
     Dim pdfFiles = context.GetObject(Of Dictionary(Of String, List(Of FileInfo)))("PdfFiles")
     ' Entries are separated by semicolons, e.g. "A;B" looks up keys "A" and "B"; keys that no
     ' export step recorded are skipped.
     For Each pdfOutput In outputSection.IncludedPdfOutputs.Split(";"c)
      If pdfFiles IsNot Nothing AndAlso pdfFiles.ContainsKey(pdfOutput) Then combineFiles.AddRange(pdfFiles(pdfOutput))
     Next
     ' Sorts by file name only, e.g. b.pdf, a.pdf becomes a.pdf, b.pdf, regardless of which output
     ' produced them.
     If outputSection.CombineOrder = PdfCombineOrder.Name Then files = combineFiles.OrderBy(Function(f) f.Name)
     For Each file In files
      ' Recorded files that no longer exist on disk are skipped without any message.
      If file.Exists Then
       inputStreams.Add(New FileStream(file.FullName, FileMode.Open, FileAccess.Read))
      End If
     Next
     For Each fileSection In outputSection.FindChildren(Of PdfFileSection)(Function(o) o.InsertOrder = InsertOrder.After)
      If IO.File.Exists(fileSection.FullPath) Then _
inputStreams.Add(New FileStream(fileSection.FullPath, FileMode.Open, FileAccess.Read))
     Next
     ' Merge reads from the open input streams, so they are kept open until the merged document
     ' has been saved.
     PdfDocumentBase.Merge(pdfDocument, CType(inputStreams.ToArray, Object()))
     Using file = New FileStream(temporaryPdfFullName, FileMode.Create)
      pdfDocument.Save(file)
     End Using 'file
    End Using 'pdfDocument
    For Each inputStream In inputStreams
     inputStream.Close()
     inputStream.Dispose()
    Next 'inputStream
    ' The existing target is deleted first because File.Move throws when the destination already
    ' exists.
    If IO.File.Exists(Me.TargetFileName) Then IO.File.Delete(Me.TargetFileName)
    IO.File.Move(temporaryPdfFullName, Me.TargetFileName)
    ' Only files from "PdfFiles" are queued, never the fixed Before/After files. The target itself
    ' is excluded so the new combined file is not deleted when it was also one of the sources.
    If outputSection.PurgeSourceDocuments Then
     Dim pdfFilesToDelete = context.GetObject(Of List(Of FileInfo))("CombinedPdfFilesToDelete")
     If pdfFilesToDelete Is Nothing Then
      pdfFilesToDelete = New List(Of FileInfo)
      context.SetObject(Of List(Of FileInfo))("CombinedPdfFilesToDelete", pdfFilesToDelete)
     End If
     pdfFilesToDelete.AddRange(combineFiles.Where(Function(fi) fi.FullName <> Me.TargetFileName))
    End If
   Finally
    ' On success the streams were already closed above, and disposing them again is harmless. On
    ' failure, this releases every stream opened before the exception.
    For Each inputStream In inputStreams
     inputStream.Dispose()
    Next 'inputStream
   End Try 'inputStreams
  End Sub

#End Region 'Methods

End Class 'CombinePdfFilesBatchProcessStep
End Namespace 'SolbeLia.ObveVik
