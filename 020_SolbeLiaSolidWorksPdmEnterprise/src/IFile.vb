''' <summary>
''' A file in the vault, by name and local path, whose latest version can be fetched.
''' </summary>
Public Interface IFile
    ReadOnly Property Name As String
    ReadOnly Property LocalPath As String
    Sub GetLatestVersion(spec As FileGetSpecification)
End Interface
