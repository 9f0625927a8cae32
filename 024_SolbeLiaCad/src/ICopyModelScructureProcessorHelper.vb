''' <summary>
''' Host operations for a model-structure copy: close or open documents by path, read the
''' open-after-copy setting, take completion info, set a mode by key.
''' </summary>
Public Interface ICopyModelScructureProcessorHelper
    Sub CloseDocument(path As String, saveChanges As Boolean)
    Sub OpenDocument(path As String)
    Function GetOpenDocumentAfterCopySetting() As Boolean
    Sub OnCopyComplete(info As CopyInfo)
    Sub SetApplicationMode(ByVal modeKey As String)
End Interface
