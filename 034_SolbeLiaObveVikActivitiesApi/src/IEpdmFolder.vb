''' <summary>
''' A folder in an EPDM vault.
''' </summary>
Public Interface IEpdmFolder
    ReadOnly Property Name As String
    ReadOnly Property LocalPath As String
End Interface
