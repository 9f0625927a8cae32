''' <summary>
''' Two option sets: drawing search scope and online or offline reference search context.
''' </summary>
Public Enum SearchMode
    DrawingFileNameSameAsModelFileName
    AllDrawingsFiles
End Enum

Public Enum ReferenceSearchContext
    Online
    Offline
End Enum
