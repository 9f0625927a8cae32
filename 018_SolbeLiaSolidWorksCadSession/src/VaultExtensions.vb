Imports System.Runtime.CompilerServices
Imports SolbeLia.SolidWorks.PdmEnterprise

Namespace SolbeLia.SolidWorks.CadSession

    Friend Module VaultExtensions

        ''' <summary>
        ''' Creates the folders, given relative to the vault's root folder, that the vault lacks.
        ''' </summary>
        <Extension>
        Friend Sub AddFolders(vault As Vault, folders As IEnumerable(Of String))
            vault.BatchAddFolders(folders.Select(Function(folder) IO.Path.Combine(vault.RootFolderPath, folder)))
        End Sub

    End Module

End Namespace
