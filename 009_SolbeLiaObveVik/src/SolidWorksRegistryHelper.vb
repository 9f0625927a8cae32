Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports Microsoft.Win32
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Where the SolidWorks versions of the user keep their material databases.
    ''' </summary>
    Public NotInheritable Class SolidWorksRegistryHelper

        Private Const SolidWorksKeyName As String = "Software\SolidWorks"

        Private Sub New()
        End Sub

        ''' <summary>
        ''' One source per SolidWorks version found under the user's registry key, newest first;
        ''' none where SolidWorks is not installed.
        ''' </summary>
        Public Shared Function GetMaterialDatabases(serviceContainer As Interfaces.Application.IServiceContainer) As IEnumerable(Of SolidWorksMaterialDatabaseSource)
            Dim result As New List(Of SolidWorksMaterialDatabaseRegistryKey)
            Using solidWorksKey = Registry.CurrentUser.OpenSubKey(SolidWorksKeyName)
                If solidWorksKey IsNot Nothing Then
                    For Each versionKeyName In solidWorksKey.GetSubKeyNames()
                        Dim match = Regex.Match(versionKeyName, "^(SolidWorks) (\d{4})$", RegexOptions.IgnoreCase)
                        If Not match.Success Then Continue For
                        result.Add(New SolidWorksMaterialDatabaseRegistryKey With {
                            .Name = match.Groups(1).Value,
                            .Version = CInt(match.Groups(2).Value),
                            .RelativeRegistryKey = $"{SolidWorksKeyName}\{versionKeyName}\ExtReferences"})
                    Next
                End If
            End Using
            Return result.OrderByDescending(Function(k) k.Version).Cast(Of SolidWorksMaterialDatabaseSource)().ToList()
        End Function

    End Class

    Friend Module MaterialDataBaseExtensions

        ''' <summary>
        ''' Reads the material database file now rather than on first use.
        ''' </summary>
        <Extension>
        Friend Sub Read(database As Global.SolbeLia.Cad.MaterialDataBase)
            database.Classifications.Count()
        End Sub

    End Module

End Namespace
