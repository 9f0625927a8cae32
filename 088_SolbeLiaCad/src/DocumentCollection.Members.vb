Imports Microsoft.Practices.Unity

Partial Public Class DocumentCollection

    ''' <summary>
    ''' A document the collection does not hold yet comes from the document context service: the
    ''' one in Services, or else the one registered in the program's container.
    ''' </summary>
    Protected Overridable Function CreateDocument(ByVal fileName As String) As Document
        Dim contextService As IDocumentContextService
        If _services IsNot Nothing AndAlso _services.Contains(GetType(IDocumentContextService)) Then
            contextService = CType(_services.GetService(GetType(IDocumentContextService)), IDocumentContextService)
        Else
            contextService = EnterpriseLibrary.Unity.CurrentContainer.Resolve(Of IDocumentContextService)()
        End If
        Dim document As IDocument = contextService.GetDocument(fileName).Read(Threading.CancellationToken.None)
        If TypeOf document Is DocumentProxy Then document = CType(document, DocumentProxy).WrappedDocument
        Dim result As Document = CType(document, Document)
        result.Documents = Me
        Return result
    End Function
End Class
