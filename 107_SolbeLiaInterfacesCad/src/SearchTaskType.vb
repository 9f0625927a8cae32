''' <summary>
''' Search strategies for a search task, numbered 0 to 5.
''' </summary>
Public Enum SearchTaskType
    SearchByReference = 0
    SearchOpenDocuments = 1
    SearchByFileLocationSettings = 2
    SearchDocumentFolder = 3
    SearchActiveDocumentFolder = 4
    SearchSubFolders = 5
End Enum
