''' <summary>
''' Connection to a named vault that is opened explicitly and then exposes the vault.
''' </summary>
Public Interface IVaultConnection
    Sub OpenConnection()
    ReadOnly Property IsOpen As Boolean
    ReadOnly Property Vault As IVault
    ReadOnly Property VaultName As String

End Interface
