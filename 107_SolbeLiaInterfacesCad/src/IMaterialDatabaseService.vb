' Creates materials by full name and returns material databases either one by path or all at once.
Imports SolbeLia.Interfaces.Application

Public Interface IMaterialDatabaseService

    Function Create(ByVal fullName As String) As IMaterialInfo

    Function GetDatabase(ByVal path As String) As IMaterialDatabase

    Function GetDatabases() As IMaterialDatabase()

End Interface
