''' <summary>
''' One vault view with vault name, login state, vault and view ids, and vault path.
''' </summary>
Public Interface IVaultView
    ReadOnly Property VaultName As String
    ReadOnly Property IsLoggedIn As Boolean

    ReadOnly Property VaultId As String
    ReadOnly Property ViewId As String

    ReadOnly Property VaultPath As String

End Interface
