''' <summary>
''' Connection to an EPDM vault, as handed to vault activities.
''' </summary>
Public Interface IEpdmVaultConnection
    Sub OpenConnection()
End Interface
