Imports SolbeLia.Interfaces

''' <summary>
''' The COM face of a DocumentCollection: documents by file name, their uncommitted parameter
''' changes, and commit or reset of those changes.
''' </summary>
Public Interface IDocumentCollection
    Property DataAdapter As IDocumentDataAdapter
    Default ReadOnly Property Item(ByVal fileName As String) As Document
    ReadOnly Property UncommittedChangesCount As Integer
    ReadOnly Property UncommittedChanges As ParameterValueCollection
    Function ContainsKey(ByVal fileName As String) As Boolean
    Function GetSelectionBySelectionInfo(ByVal info As ISelectionInfo) As ISelection
    Sub CommitChanges()
    Sub ResetChanges()
End Interface
