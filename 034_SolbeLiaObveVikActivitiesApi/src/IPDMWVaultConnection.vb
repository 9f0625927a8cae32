''' <summary>
''' Vault session that logs in with a user, password, vault and two ports, searches with
''' PDMWSearchOptions and logs out.
''' </summary>
Public Interface IPDMWVaultConnection

    Sub Login(user As String, password As String, vault As String, port As Integer, dataPort As Integer)
    Sub Logout()
    Function Search(options As PDMWSearchOptions) As IEnumerable(Of PDMWSearchResult)

End Interface
