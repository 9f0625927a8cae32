''' <summary>
''' A configuration identified only by a read-only name.
''' </summary>
Public Interface IEpdmConfiguration
    ReadOnly Property Name As String
End Interface
