Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports System.IO
Imports SolbeLia.Library.Xml

''' <summary>
''' Represents a DataSource that reads XML.
''' </summary>
''' <remarks></remarks>
Partial Public Class XmlDataSource
    Inherits DataSource

    Private _stylesheet As XmlDocument
    ''' <summary>
    ''' Gets/Sets the style sheet that is used to transform the XML of the FilePath.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property StyleSheet() As XmlDocument
        Get
            Return _stylesheet
        End Get
        Set(ByVal value As XmlDocument)
            ' Reference comparison; a different document with the same content still replaces
            ' the current one.
            If _stylesheet IsNot value Then
                _stylesheet = value
            End If
        End Set
    End Property

    Private _filePath As String
    ''' <summary>
    ''' Gets/Sets the path to the XML file to be used with this DataSource.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property FilePath() As String
        Get
            Return _filePath
        End Get
        Set(ByVal value As String)
            If _filePath <> value Then
                _filePath = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets an XDocument fetched from the file. The resulting XML is the transformation of the 
    ''' file in <see cref="FilePath"/> against the <see cref="StyleSheet"/>.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Overridable ReadOnly Property Xml() As XDocument
        Get
            'apply the stylesheet to the file
            Dim sourceDocument As XmlDocument = New XmlDocument
            ' Every access reloads the file and reruns the transform, so each read of RootItem
            ' pays that cost again.
            sourceDocument.Load(Me.FilePath)

            Dim fileArgs As XsltArgumentList = New XsltArgumentList()
            ' The stylesheet gets the file name without its directory, as a parameter in no
            ' namespace.
            fileArgs.AddParam("SourceFileName", "", System.IO.Path.GetFileName(Me.FilePath))

            ' TransformXml must return an XmlDocument here; any other result type makes this
            ' cast throw.
            Dim result As XmlDocument = CType(XmlProcessor.TransformXml(sourceDocument, Me.StyleSheet, fileArgs), XmlDocument)

            ' Round-trips through the serialized text to turn the XmlDocument into an
            ' XDocument.
            Dim document As XDocument = XDocument.Parse(result.OuterXml)

            Return document
        End Get
    End Property

    ''' <summary>
    ''' Gets the hierarchical root of the data coming from this data source.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Overridable ReadOnly Property RootItem As IHierarchicalDataItem
        Get
            Dim result As New XmlItem
            result.Name = "Root"
            result.Source = Me.Xml.Root
            Return result
        End Get
    End Property

End Class
