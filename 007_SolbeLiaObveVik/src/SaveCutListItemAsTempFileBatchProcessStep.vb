' Saves a named cut-list item of the current document as a temporary file, opens and reads it in
' the same CAD document context, and makes it the current document. The parent is stored under
' "CutListParentDocument" so that CloseCutListItemDocumentBatchProcessStep can return to it.
Imports System.IO
Imports System.Threading
Imports System.Xml.Serialization

Namespace SolbeLia.ObveVik
 Public Class SaveCutListItemAsTempFileBatchProcessStep
  Inherits DocumentBatchProcessStep

#Region "Properties"

  <XmlAttribute()>
  Public Property CutListItemName As String

#End Region 'Properties

#Region "Methods"

  Public Overrides Function ToString() As String
   Return $"Save {Me.CutListItemName} as temporary file"
  End Function

  Public Overrides Sub DoExecute(context As BatchProcessExecutionContext, token As CancellationToken)
   MyBase.DoExecute(context, token)

   'Save part as file
   Dim cadDocumentContext = Me.DocumentContext(context)
   Dim document = Me(context)
   Dim tempFile = document.SaveCutListItemAsTempFile(CutListItemName)
   ' Stops the step before any context state changes when no file was written.
   If Not tempFile.Exists Then Throw New InvalidOperationException("Failed to save cut-list item to temporary file.")
   context.SetObject("CutListParentDocument", document)
   document = cadDocumentContext.OpenDocument(tempFile.FullName)
   ' Reads with CancellationToken.None, so the step's token cannot interrupt loading the temporary
   ' document.
   document.Read(CancellationToken.None)
   Me(context) = document
  End Sub

#End Region 'Methods

End Class 'SaveCutListItemAsTempFileBatchProcessStep
End Namespace 'SolbeLia.ObveVik
