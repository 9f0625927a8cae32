Imports System.Xml
Imports System.Xml.Xsl
Imports System.Xml.XPath
Imports System.IO
Imports SolbeLia.Library.Xml
Imports <xmlns:data="http://www.solbelia.com/Schemas/Data.1.1.0.xsd">

''' <summary>
''' Represents a Xml file that can provide data to a <c>DataSource</c>.
''' </summary>
''' <remarks></remarks>
Public Class XmlFile
    Inherits DataFile

    Private _styleSheetName As String
    ''' <summary>
    ''' Gets/Sets the name of the file that is used as the style sheet.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property StyleSheetName() As String
        Get
            Return _styleSheetName
        End Get
        Set(ByVal value As String)
            _styleSheetName = value
        End Set
    End Property


    Private _styleSheet As XmlDocument = Nothing
    ''' <summary>
    ''' Gets/Sets a style sheet to be used to transform the XML of this file.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property StyleSheet() As XmlDocument
        Get
            Return _styleSheet
        End Get
        Set(ByVal value As XmlDocument)
            _styleSheet = value
        End Set
    End Property

    ''' <summary>
    ''' Fills the table with the data retrieved from the file.
    ''' </summary>
    ''' <param name="Table">The table to be filled.</param>
    ''' <returns>True if the table was filled with data, false otherwise.</returns>
    ''' <remarks></remarks>
    Public Overrides Function FillTable(ByVal table As DataTable, ByVal fillData As Boolean) As Boolean
        If table Is Nothing Then
            Throw New ArgumentNullException("table")
        End If

        table.Clear()

        Return FillTableData(table, fillData)
    End Function

    ''' <summary>
    ''' Unlike FillTable, this does not clear the table first, so derived classes can add to
    ''' existing rows.
    ''' </summary>
    Protected Function FillTableData(ByVal table As DataTable, ByVal fillData As Boolean) As Boolean
        If table Is Nothing Then
            Throw New ArgumentNullException("table")
        End If

        Dim shortName As String = Path.GetFileName(FileName)

        If String.IsNullOrEmpty(shortName) = False Then
            'apply the stylesheet defined with the file to the file
            Dim dir As String = Path.GetDirectoryName(FileName)
            If String.IsNullOrEmpty(dir) Then
                dir = DirectCast(Me.DataSource, FileSystemDataSource).DirectoryName
            End If
            If dir.EndsWith(Path.DirectorySeparatorChar) = False Then
                dir &= Path.DirectorySeparatorChar
            End If

            'Check needed because of the name concatenation below
            If File.Exists(dir & shortName) = False Then
                Return False
            End If

            Dim fileArgs As XsltArgumentList = New XsltArgumentList()
            ' For C:\data\orders.xml the stylesheet gets SourceFileName orders.xml,
            ' SourceDirectoryName C:\data\ (always ending in a separator) and
            ' SourceFileNameWithoutExtension orders.
            fileArgs.AddParam("SourceFileName", "", shortName)
            fileArgs.AddParam("SourceDirectoryName", "", dir)

            Dim nameNoExt As String = System.IO.Path.GetFileNameWithoutExtension(shortName)
            fileArgs.AddParam("SourceFileNameWithoutExtension", "", nameNoExt)

            'apply the stylesheet passed as property to the file, if any
            Dim sourceDocument As New XmlDocument
            sourceDocument.Load(dir & shortName)

            ' Without any stylesheet, the source XML itself is read into the table.
            Dim result As IXPathNavigable = sourceDocument

            ' A StyleSheet set directly takes precedence over StyleSheetName. A sheet loaded
            ' from StyleSheetName is cached in _styleSheet, so later changes to StyleSheetName
            ' are ignored until StyleSheet is set back to Nothing.
            If Me._styleSheet Is Nothing AndAlso Not String.IsNullOrEmpty(Me.StyleSheetName) Then
                'We read the style sheet from file
                shortName = Path.GetFileName(Me.StyleSheetName)
                dir = Path.GetDirectoryName(Me.StyleSheetName)
                If String.IsNullOrEmpty(dir) Then
                    dir = DirectCast(Me.DataSource, FileSystemDataSource).DirectoryName
                End If
                If dir.EndsWith(Path.DirectorySeparatorChar) = False Then
                    dir &= Path.DirectorySeparatorChar
                End If

                'Check needed because of the name concatenation below
                If File.Exists(dir & shortName) = False Then
                    ' A missing stylesheet file returns False, with the table cleared but
                    ' nothing read.
                    Return False
                End If

                Me._styleSheet = New XmlDocument
                Me._styleSheet.Load(dir & shortName)
            End If

            If Me._styleSheet IsNot Nothing Then
                'Do the transform
                result = XmlProcessor.TransformXml(sourceDocument, Me._styleSheet, fileArgs)
            End If

            ' When there is no result, nothing is read and the method still returns True.
            If result IsNot Nothing Then
                'transform the XmlDocument to a XDocument

                Dim document As XDocument = XDocument.Parse(result.CreateNavigator().OuterXml)

                'Read the data to the DataTable
                table.Read(document.Root, fillData)

            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Serializes the object to XML representation.
    ''' </summary>
    ''' <returns>An XElement object that represents the object.</returns>
    ''' <remarks></remarks>
    Public Overrides Function ToXml() As System.Xml.Linq.XElement
        ' The attribute is spelled StylesheetName. A StyleSheet document set directly is not
        ' serialized; only its file name is.
        Dim e As XElement = <data:XmlFile
                                    Id=<%= Me.Id %>
                                    Name=<%= Me.Name %>
                                    Description=<%= Me.Description %>
                                    FileName=<%= Me.FileName %>
                                    DataTableRef=<%= Me.TableRef %>
                                    StylesheetName=<%= Me.StyleSheetName %>/>

        Return e
    End Function

End Class
