' Exports the current document to PDF at TargetFileName and records the file under this step's
' DefinitionRef in the context's "PdfFiles" dictionary. A later combine step reads that
' dictionary. Drawings export their sheets according to the output section. Other documents are
' exported in an isometric, zoomed-to-fit view.
Imports System.IO
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik
 Public Class ExportPdfBatchProcessStep
  Inherits ExportDocumentBatchProcessStep

#Region "Methods"

  Public Overrides Function ToString() As String
   Return $"Export document as PDF to {Path.GetFileName(Me.TargetFileName)}"
  End Function

  Public Overrides Sub DoExecute(context As BatchProcessExecutionContext, token As Threading.CancellationToken)
   MyBase.DoExecute(context, token)

   Dim document As IDocument = Me(context)
   If document Is Nothing Then Throw New InvalidOperationException("No document in batch execution context.")
   Dim batchMode = Me.Mode(context)
   Dim outputSection = CType(Me.Definition(context), PdfOutputSection)

   If document.Type = DocumentType.Drawing Then
    ' When the active sheet is empty, the step is skipped. IgnoreMissingOutput is set first, so
    ' the missing PDF is not reported as a failure.
    If outputSection.ExportSheets And outputSection.ExcludeEmptySheets Then
     Dim activeSheet = TryCast(document.ActiveSheet, IDrawingSheet)
     If activeSheet IsNot Nothing AndAlso activeSheet.IsEmpty Then
      Me.IgnoreMissingOutput(context) = True
      Throw New TaskSkippedException("Sheet is empty.")
     End If
    End If
    Dim includeSheets = outputSection.IncludeSheets
    Dim includeSheetsList = context.GetObject(Of List(Of String))("IncludeSheets")
    ' A sheet list in the context overrides the section's filter, e.g. {"Sheet1","Sheet2"} becomes
    ' "Sheet1, Sheet2".
    If includeSheetsList IsNot Nothing Then includeSheets = String.Join(", ", includeSheetsList)
    document.ExportPdf(Me.TargetFileName, outputSection.ExportSheets, includeSheets, outputSection.ExcludeSheets, outputSection.ExcludeEmptySheets)
   Else
    document.ShowDefaultView(DefaultView.Isometric)
    document.ZoomToFit()
    document.Export(Me.TargetFileName)
   End If
   ' Expects "PdfFiles" to be present in the context already. Several targets from the same
   ' definition accumulate in one list under one key.
   Dim pdfFiles = context.GetObject(Of Dictionary(Of String, List(Of FileInfo)))("PdfFiles")
   Dim pdfFile As List(Of FileInfo)
   If pdfFiles.ContainsKey(Me.DefinitionRef) Then
    pdfFile = pdfFiles(Me.DefinitionRef)
   Else
    pdfFile = New List(Of FileInfo)
    pdfFiles.Add(Me.DefinitionRef, pdfFile)
   End If
   pdfFile.Add(New FileInfo(Me.TargetFileName))
  End Sub

#End Region 'Methods

End Class 'ExportPdfBatchProcessStep
End Namespace 'SolbeLia.ObveVik
