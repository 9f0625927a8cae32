' Closes the temporary cut-list item document and makes the parent document current again. It
' reads the parent from the "CutListParentDocument" context entry, which
' SaveCutListItemAsTempFileBatchProcessStep stores, so it must run after that step.
Imports System.IO
Imports System.Threading
Imports System.Xml.Serialization
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik
 Public Class CloseCutListItemDocumentBatchProcessStep
  Inherits DocumentBatchProcessStep

#Region "Properties"

  <XmlAttribute()>
  Public Property CutListItemName As String

#End Region 'Properties

#Region "Methods"

  Public Overrides Function ToString() As String
   Return $"Close temporary file for {Me.CutListItemName}"
  End Function

  Public Overrides Sub DoExecute(context As BatchProcessExecutionContext, token As CancellationToken)
   MyBase.DoExecute(context, token)

   Dim document = Me(context)
   document.Close()
   document.Dispose()

   Dim parentDocument = context.GetObject(Of IDocument)("CutListParentDocument")
   If parentDocument IsNot Nothing Then parentDocument.Activate()
   ' The parent is written back even when it is Nothing, so later steps then see no current
   ' document.
   Me(context) = parentDocument
  End Sub

#End Region 'Methods

End Class 'CloseCutListItemDocumentBatchProcessStep
End Namespace 'SolbeLia.ObveVik
