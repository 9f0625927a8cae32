Imports System.IO

Partial Public Class DocumentDataAdapter

  ''' <summary>
  ''' The attribute definition under which the online holders keep their data on the first
  ''' feature of a document; set by the host that registered it with SolidWorks.
  ''' </summary>
  Public Shared Property AttributeDefinition As Global.SolidWorks.Interop.sldworks.AttributeDef

  ''' <summary>
  ''' The Document Manager through which the offline holders open files; set by the host, which
  ''' holds the licence key.
  ''' </summary>
  Public Shared Property DocumentManager As SwDocumentMgr.SwDMApplication

  ''' <summary>
  ''' Opens a file through the Document Manager for writing. Gives Nothing when no Document
  ''' Manager is set or the file cannot be opened.
  ''' </summary>
  Friend Shared Function GetDocument(ByVal fullPath As String) As SwDocumentMgr.SwDMDocument12
    If DocumentManager Is Nothing OrElse String.IsNullOrEmpty(fullPath) Then Return Nothing
    Dim documentType As SwDocumentMgr.SwDmDocumentType = SwDocumentMgr.SwDmDocumentType.swDmDocumentUnknown
    Select Case Path.GetExtension(fullPath).ToUpper
      Case ".SLDPRT" : documentType = SwDocumentMgr.SwDmDocumentType.swDmDocumentPart
      Case ".SLDASM" : documentType = SwDocumentMgr.SwDmDocumentType.swDmDocumentAssembly
      Case ".SLDDRW" : documentType = SwDocumentMgr.SwDmDocumentType.swDmDocumentDrawing
    End Select
    Dim openError As SwDocumentMgr.SwDmDocumentOpenError
    Dim document = DocumentManager.GetDocument(fullPath, documentType, False, openError)
    If openError <> SwDocumentMgr.SwDmDocumentOpenError.swDmDocumentOpenErrorNone Then
      Trace.WriteLine(String.Format("Document Manager could not open {0}: {1}", fullPath, openError))
    End If
    Return TryCast(document, SwDocumentMgr.SwDMDocument12)
  End Function

End Class
