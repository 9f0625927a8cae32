''' <summary>
''' Named group of materials, as listed by a material database.
''' </summary>
Public Interface IMaterialClassification
    ReadOnly Property Name As String

    ReadOnly Property Materials As IMaterialInfo()
End Interface
