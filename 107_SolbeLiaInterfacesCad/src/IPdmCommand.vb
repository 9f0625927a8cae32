''' <summary>
''' Two command interfaces, one carrying a PdmPath string and the other a Vault string.
''' </summary>
Public Interface IPdmPathCommand
    Property PdmPath As String
End Interface

Public Interface IPdmCommand
    Property Vault As String
End Interface
