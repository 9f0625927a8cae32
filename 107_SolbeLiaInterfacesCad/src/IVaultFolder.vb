''' <summary>
''' Vault folder with a name, a local path and a call to add files.
''' </summary>
Public Interface IVaultFolder
    Inherits IVaultObject

    ReadOnly Property Name As String

    ReadOnly Property LocalPath As String

    Sub AddFiles(ByVal files As IEnumerable(Of String))
End Interface
