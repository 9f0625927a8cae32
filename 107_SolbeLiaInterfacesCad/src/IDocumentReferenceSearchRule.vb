''' <summary>
''' Interface for documents seach rule
''' </summary>
''' <remarks></remarks>
Public Interface IDocumentReferenceSearchRule
    ''' <summary>
    ''' Searches for candidate document references based on document IDs.
    ''' </summary>
    ''' <param name="document"></param>
    ''' <param name="type"></param>
    ''' <returns>
    ''' List of paths to the files that are probably are referring to the Result document.
    ''' </returns>
    ''' <remarks></remarks>
    Function GetReferringDocumentCandidates(ByVal document As IDocument, ByVal type As DocumentType) As ReadOnlyDocumentCollection

    ''' <param name="missingReferencePath"></param>
    ''' <param name="parentDocumet"></param>
    '''<returns>
    ''' List of paths to the files that are probably are missing.
    ''' </returns>
    ''' <remarks>The candidates are ordered by probability.</remarks>
    Function GetMissingReferenceCandidates(ByVal missingReferencePath As String, ByVal parentDocumet As IDocument) As ReadOnlyDocumentCollection
End Interface
