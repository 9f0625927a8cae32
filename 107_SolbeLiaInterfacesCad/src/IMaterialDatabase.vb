''' <summary>
''' Material database file with its name, path and classifications, plus a check for whether it
''' contains a given material.
''' </summary>
Public Interface IMaterialDatabase

    ReadOnly Property Name As String
    ReadOnly Property NameWithExtension As String
    ReadOnly Property FilePath As String

    Function Contains(material As IMaterialInfo) As Boolean

    ReadOnly Property Classifications As IMaterialClassification()

End Interface
