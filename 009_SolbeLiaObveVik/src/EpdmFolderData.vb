' Plain holder for a folder Id and a subfolder-inclusion flag.
Namespace SolbeLia.ObveVik
Public Class EpdmFolderData
    Public Id As Integer
    Public IncludeSubFolders As Boolean
End Class
End Namespace
