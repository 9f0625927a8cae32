''' <summary>
''' One material, with its short name, full name and custom properties.
''' </summary>
Public Interface IMaterialInfo

    ReadOnly Property Name As String

    ReadOnly Property FullName As String

    ReadOnly Property CustomProperties As IMaterialCustomProperty()
End Interface
