' Provides the generic item-table variant of the table export. Its table is the ItemTableSection
' that contains the configured export. Export.Create builds that export over the grid and runs it
' once to TargetFileName.
Imports System.IO

Namespace SolbeLia.ObveVik
 ''' <summary>
 ''' A batch process step that exports the items of a document using an item table export.
 ''' </summary>
 Public Class TableExportBatchProcessStep
  Inherits TableExportBatchProcessStepBase

#Region "Methods"

  Public Overrides Function ToString() As String
   Return $"Export using item table to {Path.GetFileName(Me.TargetFileName)} using {ExportName}"
  End Function

  Public Overrides Sub DoExecute(context As BatchProcessExecutionContext, token As Threading.CancellationToken)
   MyBase.DoExecute(context, token)
  End Sub

  Protected Overrides Function GetItemTableSection(context As BatchProcessExecutionContext) As ItemTableSection
   Dim outputSection = CType(Definition(context), TableExportDocumentOutputSection)
   Dim exportSection = outputSection.Export
   ' Fails early when the output section names no export, before the base class builds a grid.
   If exportSection Is Nothing Then Throw New InvalidOperationException($"Export is not defined in table export {outputSection.DisplayName}")
   Return exportSection.FindParent(Of ItemTableSection)
  End Function

  Protected Overrides Sub DoExport(context As BatchProcessExecutionContext, grid As ItemGridPresenter, token As Threading.CancellationToken)
   Dim outputSection = CType(Definition(context), TableExportDocumentOutputSection)
   Dim exportSection = outputSection.Export
   Dim tableExport = Export.Create(grid, exportSection)

   ' The export runs over the whole grid and takes no item. The loop only ensures it runs once
   ' when the grid has at least one item, so an empty grid writes nothing.
   For Each item In grid.Items
    Dim itemPresenter = CType(item, ItemItemPresenter)
    tableExport.Execute(token, Me.TargetFileName)
    Exit For
   Next 'item
  End Sub

#End Region 'Methods

End Class 'TableExportBatchProcessStep
End Namespace 'SolbeLia.ObveVik
