''' <summary>
''' A variable defined in an EPDM vault.
''' </summary>
Public Interface IEpdmVariable
    ReadOnly Property Name As String
End Interface
