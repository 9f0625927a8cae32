''' <summary>
''' Name, value, description and units of one material custom property, all as strings.
''' </summary>
Public Interface IMaterialCustomProperty
    ReadOnly Property Name As String
    ReadOnly Property Value As String
    ReadOnly Property Description As String
    ReadOnly Property Units As String
End Interface
