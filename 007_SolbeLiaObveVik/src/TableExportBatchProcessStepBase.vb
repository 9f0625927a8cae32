' Serves as the base for table exports. DoExecute asks the subclass for the table section and
' builds a grid presenter over the current batch mode and the context's "BomRow". It updates the
' grid, hands it to the subclass's DoExport, and then disposes it.
Imports System.IO
Imports System.Threading
Imports System.Xml.Serialization

Namespace SolbeLia.ObveVik
 Public MustInherit Class TableExportBatchProcessStepBase
  Inherits ExportDocumentBatchProcessStep

#Region "Properties"

  <XmlAttribute()>
  Public Property ExportName As String

#End Region 'Properties

#Region "Methods"

  Public Overrides Function ToString() As String
   Return $"Export using item table to {Path.GetFileName(Me.TargetFileName)} using {ExportName}"
  End Function

  Protected MustOverride Function GetItemTableSection(context As BatchProcessExecutionContext) As ItemTableSection

  Protected MustOverride Sub DoExport(context As BatchProcessExecutionContext, grid As ItemGridPresenter, token As CancellationToken)

  Public Overrides Sub DoExecute(context As BatchProcessExecutionContext, token As CancellationToken)
   MyBase.DoExecute(context, token)

   Dim itemTable = Me.GetItemTableSection(context)
   Dim batchMode As BatchMode = Me(context)
   Dim bomRow = context.GetObject(Of BomRow)("BomRow")
   ' Uses the hard-coded presenter when the table defines no UpdateTableActivity, and the
   ' activity-based one otherwise; both receive the same BomRow through a lambda, which may be
   ' Nothing.
   Dim grid As ItemGridPresenter = If((itemTable.UpdateTableActivity Is Nothing),
                                      New HardCodedItemGridPresenter(batchMode, itemTable, Function() bomRow),
                                      New ActivityBasedItemGridPresenter(batchMode, itemTable, Function() bomRow))
   ' The grid is disposed even when the update or the export throws.
   Try
    grid.Update(token)
    Me.DoExport(context, grid, token)
   Finally
    grid.Dispose()
   End Try 'grid
  End Sub

#End Region 'Methods

End Class 'TableExportBatchProcessStepBase
End Namespace 'SolbeLia.ObveVik
