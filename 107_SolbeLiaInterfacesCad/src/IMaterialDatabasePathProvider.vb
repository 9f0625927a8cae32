''' <summary>
''' Supplies material database file paths as a string array.
''' </summary>
Public Interface IMaterialDatabasePathProvider

    Function GetDatabasePaths() As String()

End Interface
