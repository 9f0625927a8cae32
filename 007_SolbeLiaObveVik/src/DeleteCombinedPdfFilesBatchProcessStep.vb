' Deletes the exported PDFs that combine steps queued under "CombinedPdfFilesToDelete" and reports
' each deletion in the output grid of the active tab.
Imports System.Collections.Generic
Imports System.IO

Namespace SolbeLia.ObveVik
 Public Class DeleteCombinedPdfFilesBatchProcessStep
  Inherits BatchProcessStep

#Region "Methods"

  Public Overrides Sub DoExecute(context As BatchProcessExecutionContext, token As Threading.CancellationToken)
   MyBase.DoExecute(context, token)

   Dim combinedPdfFilesToDelete = context.GetObject(Of List(Of FileInfo))("CombinedPdfFilesToDelete")
   Dim grid = Me(context).Presenter.TableViewPresenter.ActiveTab.ContentPresenter
   ' If no combine step queued any files, the entry is absent and nothing is deleted.
   If combinedPdfFilesToDelete IsNot Nothing Then
    For Each pdfFile In combinedPdfFilesToDelete
     ' Files that are already gone are skipped and get no output message.
     If pdfFile.Exists Then
      pdfFile.Delete()
      grid.UpdateOutput(pdfFile.Name, $"{pdfFile.Name} was deleted due to combining PDF files.")
     End If
    Next 'pdfFile
   End If
  End Sub

  Public Overrides Function ToString() As String
   Return "Delete source files for combined PDFs"
  End Function

#End Region 'Methods

End Class 'DeleteCombinedPdfFilesBatchProcessStep
End Namespace 'SolbeLia.ObveVik
