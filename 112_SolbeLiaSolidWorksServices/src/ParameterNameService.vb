' Supplies the valid parameter names for a feature chosen by name. Only the CustomProperties
' feature has any names; they are read from a properties.txt file in the folder that SolidWorks is
' set to use for custom property files.
Imports SolbeLia.Interfaces
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

<CLSCompliant(False)>
Public Class ParameterNameService
    Implements IParameterNameService

    Private _solidWorks As SldWorks

    Public Sub New(ByVal solidWorks As SldWorks)
        _solidWorks = solidWorks
    End Sub

    Public Function GetValidParameterNames(ByVal featureName As String) As String() Implements IParameterNameService.GetValidParameterNames
        Dim parameterNames = New List(Of String)
        ' Any other feature name, including Nothing, falls through and yields an empty array.
        Select Case featureName
            Case "CustomProperties"
                parameterNames = GetCustomPropertyNames()
        End Select
        Return parameterNames.ToArray()
    End Function

    Private Function GetCustomPropertyNames() As List(Of String)
        Dim propertyNames = New List(Of String)
        Dim propertiesFilePath = _solidWorks.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swFileLocationsCustomPropertyFiles)
        If String.IsNullOrEmpty(propertiesFilePath) = False Then
            ' A separator is added when missing so the file name joins onto the folder, for
            ' example C:\Props becomes C:\Props\properties.txt.
            If propertiesFilePath.EndsWith(System.IO.Path.DirectorySeparatorChar) = False Then
                propertiesFilePath += System.IO.Path.DirectorySeparatorChar
            End If
            Dim propertiesFile = propertiesFilePath + "properties.txt"
            If System.IO.File.Exists(propertiesFile) Then
                Using propertiesFileReader = New System.IO.StreamReader(propertiesFilePath + "properties.txt")
                    While propertiesFileReader.EndOfStream = False
                        ' Each line becomes one name exactly as written, so blank lines and
                        ' repeated names are kept.
                        Dim propertyName As String = propertiesFileReader.ReadLine()
                        propertyNames.Add(propertyName)
                    End While
                    propertiesFileReader.Close()
                End Using
            End If
        End If
        ' The list is sorted with the default string comparer. It comes back empty when the
        ' setting is empty or the file is missing.
        propertyNames.Sort()
        Return propertyNames
    End Function
End Class
