' Vault with a root folder path. It adds files and folders in batches, gets folders by local path
' or creates them if needed, returns files, and creates file get specifications.
Imports SolbeLia.ObveVik.Activities.Api

Public Interface IVault
    ReadOnly Property Name As String

    ReadOnly Property RootFolderPath As String

    Sub BatchAddFiles(ByVal files As IEnumerable(Of BatchAddFileInfo))
    Sub BatchAddFolders(ByVal folders As IEnumerable(Of String))

    Function GetFolder(ByVal localPath As String) As IVaultFolder
    Function AddOrGetFolder(ByVal localPath As String) As IVaultFolder

    Function GetFile(ByVal localPath As String) As IEpdmFile

    Function CreateFileGetSpecification() As IFileGetSpecification

End Interface
