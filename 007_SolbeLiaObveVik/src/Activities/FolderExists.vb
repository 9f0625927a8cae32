' Overrides CheckIfExists with Directory.Exists. A path naming an existing file, or a missing
' path, therefore gives False.
Imports SolbeLia.ObveVik.Activities.Api
Imports System.IO
Imports System.Drawing
Imports System.Activities

Namespace SolbeLia.ObveVik.Activities

<ActivityGroup("File IO")>
<ToolboxBitmap(GetType(FileExists), "Folder_32x32.png")>
Public Class FolderExists
    Inherits FileOrFolderExists

    Public Overrides Function CheckIfExists(fileOrFolderName As String) As Boolean
        Return Directory.Exists(fileOrFolderName)
    End Function

End Class

End Namespace
