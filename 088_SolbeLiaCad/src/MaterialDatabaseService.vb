Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library

''' <summary>
''' The <see cref="MaterialDatabaseService"/> allows to manage (find) existing and create new <see cref="IMaterialDatabase"/>
''' </summary>
Public MustInherit Class MaterialDatabaseService
    Implements IMaterialDatabaseService

    ''' <summary>
    ''' Only GetDatabases uses the provider. GetDatabase and Create work without it.
    ''' </summary>
    Private _provider As IMaterialDatabasePathProvider

    Public Sub New(provider As IMaterialDatabasePathProvider)
        _provider = provider
    End Sub

    ''' <summary>
    ''' Retrieves <see cref="IMaterialDatabase"/> by path
    ''' </summary>
    ''' <param name="path">Path to a file</param>
    ''' <returns>file object</returns>
    Public Function GetDatabase(path As String) As IMaterialDatabase Implements IMaterialDatabaseService.GetDatabase
        ' Each call builds a new object, so the same path twice gives two separate instances.
        Return New MaterialDataBase(path)
    End Function

    ''' <summary>
    ''' Retrieves all <see cref="IMaterialDatabase"/> that GarneRia found either through config ini or env-vars 
    ''' </summary>
    ''' <returns>File objects</returns>
    Public Function GetDatabases() As IMaterialDatabase() Implements IMaterialDatabaseService.GetDatabases
        Dim result As New List(Of IMaterialDatabase)()

        ' Paths keep the provider's order, and duplicate paths give duplicate entries. If
        ' there are no paths, the result is an empty array, not Nothing.
        For Each path As String In _provider.GetDatabasePaths()
            result.Add(New MaterialDataBase(path))
        Next

        Return result.ToArray()

    End Function

    ''' <summary>
    ''' Creates a new <see cref="IMaterialInfo"/>
    ''' </summary>
    ''' <param name="fullName">Fullpath to file</param>
    ''' <returns>file object</returns>
    Public Function Create(fullName As String) As IMaterialInfo Implements IMaterialDatabaseService.Create
        ' fullName is passed on unchanged, with no check here.
        Return New MaterialInfo(fullName)
    End Function

End Class
