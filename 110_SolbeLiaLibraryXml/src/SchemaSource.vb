Imports System.IO
Imports System.Xml.Schema

''' <summary>
''' Gives the schema of one version of a document family.
''' </summary>
Public Interface ISchemaSource
    ''' <summary>
    ''' Returns Nothing when there is no schema for the version.
    ''' </summary>
    Function GetSchemas(definition As DocumentVersionDefinition) As XmlSchemaSet
End Interface

''' <summary>
''' Reads schemas from files named Name.Version.xsd in one folder, for example
''' Schemas\Profile.6.0.0.xsd.
''' </summary>
Public Class SchemaSource
    Implements ISchemaSource

    Private _directoryName As String

    ''' <summary>
    ''' Uses the Schemas folder in the application's base directory.
    ''' </summary>
    Public Sub New()
        Me.New(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Schemas"))
    End Sub

    Public Sub New(directoryName As String)
        _directoryName = directoryName
    End Sub

    Public Function GetSchemas(definition As DocumentVersionDefinition) As XmlSchemaSet Implements ISchemaSource.GetSchemas
        Dim fileName As String = Path.Combine(_directoryName, String.Format("{0}.{1}.xsd", definition.Name, definition.Version))
        If Not File.Exists(fileName) Then
            Return Nothing
        End If
        ' The target namespace is taken from the schema file itself.
        Dim schemas As New XmlSchemaSet
        schemas.Add(Nothing, fileName)
        schemas.Compile()
        Return schemas
    End Function
End Class
