''' <summary>
''' Folder library rule whose text form is "{Folder} = " followed by the folder path.
''' </summary>
Public Class FolderRuleInfo
    Inherits LibraryRule

    Public FolderPath As String
    Public Overrides Function ToString() As String
        Const FolderRuleLabel As String = "{Folder}"
        Return FolderRuleLabel & " = " & FolderPath
    End Function
End Class
