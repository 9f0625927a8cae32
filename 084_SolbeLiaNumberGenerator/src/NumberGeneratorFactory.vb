' Builds number generators from XML configuration, choosing the generator kind by each element's
' name. CreateGenerators passes every child element to CreateGenerator and keys the results by the
' element's Id attribute.
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Data.SqlDbType
Imports System.IO
Imports System.Xml.XPath

Imports SolbeLia.Interfaces.Cad

Public Class NumberGeneratorFactory
  Inherits Object
  Public Shared Function CreateGenerators(ByVal source As XElement, ByVal defaultDirectoryName As String) As NumberGeneratorDictionary
    If (source Is Nothing) Then
      Throw New ArgumentNullException("source")
    End If
    Dim result As NumberGeneratorDictionary = New NumberGeneratorDictionary()
    For Each xNumberGenerator As XElement In source.Elements()
      Dim numberGenerator As NumberGeneratorBase = NumberGeneratorFactory.CreateGenerator(xNumberGenerator, defaultDirectoryName)
      ' A later element with an Id already in use is still constructed but then discarded, so the
      ' first one wins.
      If Not result.ContainsKey(xNumberGenerator.@Id) Then
        result.Add(xNumberGenerator.@Id, numberGenerator)
      End If
    Next xNumberGenerator
    Return result
  End Function
  Public Shared Function CreateGenerator(ByVal source As XElement, ByVal defaultDirectoryName As String) As NumberGeneratorBase
    If (source Is Nothing) Then
      Throw New ArgumentNullException("source")
    End If
    Dim result As NumberGeneratorBase = Nothing
    ' Matching ignores case, and an unrecognised element name leaves result as Nothing, which
    ' CreateGenerators still stores.
    Select Case (source.Name.LocalName.ToLower())
      Case "LegacyNumberGenerator".ToLower()
        Dim directoryName As String
        Dim fileName As String = source.@FileName
        directoryName = source.@DirectoryName
        ' A rooted FileName overrides a non-empty DirectoryName, so FileName C:\data\n.txt gives
        ' C:\data. Without DirectoryName the default is used, even for a rooted FileName.
        If Not String.IsNullOrEmpty(directoryName) Then
          If Path.IsPathRooted(fileName) Then
            directoryName = Path.GetDirectoryName(fileName)
          End If
        Else
          directoryName = defaultDirectoryName
        End If
        result = New LegacyNumberGenerator(source, fileName, directoryName)
      Case "SqlNumberGenerator".ToLower()
        result = New SqlNumberGenerator(source)
      Case "XmlNumberGenerator".ToLower()
        result = New XmlNumberGenerator(source, defaultDirectoryName)
    End Select
    Return result
  End Function
End Class
