' Provides the XML variant of the table export. The table view named by ExportUsingTableView
' becomes the grid that the base class builds. XML is written through the first grid item's
' ExportAsXml, with one export column per variable of the profile. A relative stylesheet path is
' resolved against the profile's directory.
Imports System.Collections.Generic
Imports System.IO
Imports System.Threading

Namespace SolbeLia.ObveVik
 Public Class ExportXmlDocumentBatchProcessStep
  Inherits TableExportBatchProcessStepBase

#Region "Methods"

  Public Overrides Function ToString() As String
   Return $"Export document as XML to {Path.GetFileName(Me.TargetFileName)}"
  End Function

  Public Overrides Sub DoExecute(context As BatchProcessExecutionContext, token As CancellationToken)
   MyBase.DoExecute(context, token)
  End Sub

  Protected Overrides Function GetItemTableSection(context As BatchProcessExecutionContext) As ItemTableSection
   Dim outputSection = CType(Definition(context), XmlDocumentOutputSection)
   Dim exportTable = outputSection.ExportUsingTableView
   ' Fails before the base class builds a grid, so a missing table view never reaches DoExport.
   If exportTable Is Nothing Then Throw New InvalidOperationException($"Export section not defined in xml export {outputSection.DisplayName}")
   Return exportTable
  End Function

  Protected Overrides Sub DoExport(context As BatchProcessExecutionContext, grid As ItemGridPresenter, token As CancellationToken)
   Dim outputSection = CType(Definition(context), XmlDocumentOutputSection)
   Dim xmlStylesheet = outputSection.StylesheetFileName
   ' For example, "style.xsl" with the profile at C:\Profiles\p.xml becomes C:\Profiles\style.xsl;
   ' rooted and empty names are left as they are.
   If Not String.IsNullOrEmpty(xmlStylesheet) AndAlso Not Path.IsPathRooted(xmlStylesheet) Then _
   xmlStylesheet = Path.GetDirectoryName(outputSection.RootSection.Profile.FullPath) & Path.DirectorySeparatorChar & xmlStylesheet
   Dim cadDocument = Me(context)
   Dim exportColumns = Me.GetExportColumns(outputSection.RootSection.Variables)
   If outputSection.ExportUsingTableView Is Nothing Then Throw New InvalidOperationException($"Table view not defined in xml export {outputSection.DisplayName}")

   ' Only the first grid item is exported, and ExportAsXml writes the whole file from it. An empty
   ' grid writes nothing.
   For Each item In grid.Items
    CType(item, ItemItemPresenter).ExportAsXml(Me.TargetFileName, xmlStylesheet, outputSection.ExportTopLevelOnly, outputSection.IncludeMassProperties,
                                                exportColumns, True, outputSection.DecimalSeparator)
    Exit For
   Next 'item
  End Sub

  ''' <summary>
  ''' Columns are yielded lazily, one per variable in AllVariables, and are only built when
  ''' ExportAsXml enumerates them.
  ''' </summary>
  Private Iterator Function GetExportColumns(variables As VariablesSection) As IEnumerable(Of ExportColumn)
   For Each [variable] In variables.AllVariables
    Yield New ExportColumn With {.ColumnName = [variable].Name,
                                 .ColumnKey = [variable].EquationVariableName,
                                 .Getter = Function(item) item.Item([variable].Id).Value,
                                 .HasColumn = Function(item)
                                               ' An ItemReference is followed to its referenced
                                               ' item so that references report the variables of
                                               ' their target; the Getter reads through item.Item
                                               ' without this step. Each lambda captures its own
                                               ' iteration's variable.
                                               Dim candidate = item.Item
                                               If TypeOf candidate Is ItemReference Then candidate = CType(candidate, ItemReference).ReferencedItem
                                               Return candidate.HasVariable([variable].Id)
                                              End Function,
                                 .VariableId = [variable].Id}
   Next 'variable
  End Function

#End Region 'Methods

End Class 'ExportXmlDocumentBatchProcessStep
End Namespace 'SolbeLia.ObveVik
