' Builds a keyed set of data sources from an XML configuration element, and defines the shared
' base class, the Id-indexed collection and the exception types those sources use.
' CreateDataSources reads three child kinds in a fixed order: file system sources, then database
' sources, then XML sources. It turns each element's attributes into an object and attaches child
' table sources (text, XML and material files, or queries with parameters) to that source's
' DataTableSources. DataSetRef is resolved against the supplied DataSetDictionary, and relative
' paths fall back to a default directory. A failure inside the build loop is traced and rethrown
' as DataSourceException.
Imports System.Collections.ObjectModel
Imports System.Data
Imports System.IO
Imports System.Xml
Imports System.Xml.Linq
Imports System.Xml.XPath
Imports SolbeLia.Data
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Xml
Imports SolbeLia.Library.Diagnostics
Imports SolbeLia.Interfaces.Data
Imports <xmlns:ds="http://www.solbelia.com/Schemas/Data.1.1.0.xsd">


''' <summary>
''' Holds only the shared factory method; the attribute names it reads come from the ds namespace
''' imported above.
''' </summary>
Friend Class DataSourceFactory
    ''' <summary>
    ''' Returns a dictionary keyed by each element's Id attribute. defaultDirectoryName fills in
    ''' missing or directory-less paths, and materialPaths supplies the file list for every material
    ''' child source. A null source is rejected before the try block, so it surfaces as
    ''' ArgumentNullException rather than DataSourceException.
    ''' </summary>
    Friend Shared Function CreateDataSources(ByVal source As XElement, ByVal dataSets As DataSetDictionary, _
                                             ByVal defaultDirectoryName As String, Optional ByVal materialPaths() As String = Nothing) As DataSourceDictionary
        StructuredTraceSource.Instance.Enter()
        If (source Is Nothing) Then
            Throw New ArgumentNullException("source")
        End If
        Dim returnVal As New DataSourceDictionary()

        StructuredTraceSource.Instance.TraceInformation("Creating DataSources...")
        Try

            ' create file system data sources
            StructuredTraceSource.Instance.TraceInformation("Creating FileSystemDataSources...")
            For Each node As XElement In source.<ds:FileSystemDataSource>
                Dim fileSystemSource As FileSystemDataSource = New FileSystemDataSource()
                fileSystemSource.Id = node.@Id
                fileSystemSource.Name = node.@Name
                fileSystemSource.Description = node.@Description
                fileSystemSource.DirectoryName = node.@SourceDirectoryName
                ' An empty or absent SourceDirectoryName falls back to the caller's default
                ' directory.
                If String.IsNullOrEmpty(fileSystemSource.DirectoryName) Then
                    fileSystemSource.DirectoryName = defaultDirectoryName
                End If
                ' An unknown or empty DataSetRef is silently ignored, leaving DataSet unassigned
                ' instead of raising an error.
                If (Not String.IsNullOrEmpty(node.@DataSetRef) AndAlso dataSets.ContainsKey(node.@DataSetRef)) Then
                    fileSystemSource.DataSet = dataSets(node.@DataSetRef)
                End If

                ' add children (text file(s), xml file(s), material file(s))
                If node.Elements.Count > 0 Then

                    ' create text files
                    StructuredTraceSource.Instance.TraceInformation("Creating TextFiles...")
                    For Each elementTextFile As XElement In node.<ds:TextFile>
                        Dim textFileSource As TextFile = New TextFile()
                        textFileSource.TableRef = elementTextFile.@DataTableRef
                        textFileSource.FileName = elementTextFile.@FileName
                        textFileSource.Id = elementTextFile.@Id
                        textFileSource.Name = elementTextFile.@Name
                        textFileSource.Description = elementTextFile.@Description
                        fileSystemSource.DataTableSources.Add(textFileSource)
                    Next

                    ' create xml files
                    StructuredTraceSource.Instance.TraceInformation("Creating XmlFiles...")
                    For Each xmlFileNode As XElement In node.<ds:XmlFile>
                        Dim xmlFileSource As XmlFile = New XmlFile()
                        xmlFileSource.TableRef = xmlFileNode.@DataTableRef
                        xmlFileSource.FileName = xmlFileNode.@FileName
                        xmlFileSource.Id = xmlFileNode.@Id
                        xmlFileSource.Name = xmlFileNode.@Name
                        xmlFileSource.Description = xmlFileNode.@Description
                        xmlFileSource.StyleSheetName = xmlFileNode.@StylesheetName
                        fileSystemSource.DataTableSources.Add(xmlFileSource)
                    Next

                    ' create material data sources
                    StructuredTraceSource.Instance.TraceInformation("Creating MaterialDataSources...")
                    For Each node2 As XElement In node.<ds:MaterialDataSource>
                        Dim materialSource = New MaterialDataSource()
                        materialSource.TableRef = node2.@DataTableRef
                        materialSource.Id = node2.@Id
                        ' The stylesheet comes from an embedded resource in the assembly that
                        ' defines XmlDataSource, not from the configured directory, so every
                        ' material source gets the same transform.
                        Dim sourceXmlDocument = XmlProcessor.GetXmlDocumentFromResource(GetType(XmlDataSource).Assembly, "SolidWorks Materials 2008.03.xslt")
                        materialSource.StyleSheet = sourceXmlDocument
                        ' Without materialPaths, the material source is added with an empty
                        ' FileNames list.
                        If Not materialPaths Is Nothing Then
                            For Each item As String In materialPaths
                                Dim fileName As String = item
                                Dim filenameWithoutExtension As String = Path.GetFileNameWithoutExtension(item)
                                ' The name check ignores case, but the Replace below is
                                ' case-sensitive. It only rewrites paths that contain the exact
                                ' lowercase spelling and leaves other casings as they were.
                                If filenameWithoutExtension.Equals("solidworks materials", StringComparison.InvariantCultureIgnoreCase) Then
                                    fileName = item.Replace("solidworks materials", "SolidWorks Materials")
                                End If
                                materialSource.FileNames.Add(fileName)
                            Next
                        End If
                        fileSystemSource.DataTableSources.Add(materialSource)
                    Next

                End If

                ' add filesystem data source
                returnVal.Add(node.@Id, fileSystemSource)
            Next

            ' create database data sources
            StructuredTraceSource.Instance.TraceInformation("Creating DatabaseDataSources...")
            For Each node As XElement In source.<ds:DatabaseDataSource>
                Dim databaseSource As New DataBaseDataSource()
                databaseSource.Id = node.@Id
                databaseSource.Name = node.@Name
                databaseSource.Description = node.@Description
                ' Enum.Parse is case-sensitive and throws on an unknown or missing name. The catch
                ' below then wraps that as DataSourceException, which aborts the whole build.
                databaseSource.ConnectionType = _
                    CType([Enum].Parse(GetType(ConnectionType), node.@ConnectionType), ConnectionType)
                databaseSource.ConnectionString = node.@ConnectionString
                If (Not String.IsNullOrEmpty(node.@DataSetRef) AndAlso dataSets.ContainsKey(node.@DataSetRef)) Then
                    databaseSource.DataSet = dataSets(node.@DataSetRef)
                End If

                ' add children (query(ies)) if exists
                If node.Elements.Count > 0 Then

                    'create query(ies)
                    StructuredTraceSource.Instance.Enter()
                    StructuredTraceSource.Instance.TraceInformation("Creating Queries...")
                    For Each nodeQuery As XElement In node.<ds:Query>
                        Dim newQuery As New Query()
                        newQuery.Id = nodeQuery.@Id
                        newQuery.Name = nodeQuery.@Name
                        newQuery.Description = nodeQuery.@Description
                        newQuery.QueryString = nodeQuery.@QueryString
                        newQuery.TableRef = nodeQuery.@DataTableRef
                        ' CBool accepts text such as "True" or "False". Text that cannot convert
                        ' throws, and that fails the entire build.
                        newQuery.UpdateAutomatically = CBool(nodeQuery.@UpdateAutomatically)

                        'create parameters(s)
                        If nodeQuery.<ds:Parameter>.Count > 0 Then
                            StructuredTraceSource.Instance.TraceInformation("Creating Parameters...")
                            For Each nodeParameter As XElement In nodeQuery.<ds:Parameter>
                                Dim newParameter As New Parameter()
                                newParameter.Id = nodeParameter.@Id
                                newParameter.Name = nodeParameter.@Name
                                newParameter.Description = nodeParameter.@Description
                                ' The DataType attribute must name a System.Data.DbType member
                                ' exactly, for example "Int32" or "String".
                                newParameter.DataType = CType([Enum].Parse(GetType(DbType), nodeParameter.@DataType), DbType)
                                newParameter.Value = nodeParameter.@Value
                                newQuery.Parameters.Add(newParameter)
                            Next
                        End If

                        databaseSource.DataTableSources.Add(newQuery)
                    Next
                    StructuredTraceSource.Instance.Leave()
                End If

                ' add database data source
                returnVal.Add(node.@Id, databaseSource)
            Next

            ' create xml data sources
            StructuredTraceSource.Instance.TraceInformation("Creating DatabaseDataSources...")
            For Each nodeXmlDataSource As XElement In source.<ds:XmlDataSource>
                Dim fileType As String = nodeXmlDataSource.@Type
                ' The Type attribute selects the kind of source: "Materials" builds a material
                ' database source with the embedded stylesheet, and any other value, including an
                ' absent one, builds a plain XmlDataSource.
                Select Case fileType
                    Case "Materials"
                        Dim materialDatabaseSource As New MaterialDataBaseDataSource()
                        ' Name is taken from the Id attribute; the Id property is not set here.
                        materialDatabaseSource.Name = nodeXmlDataSource.@Id
                        Dim sourceXmlDocument = XmlProcessor.GetXmlDocumentFromResource(GetType(XmlDataSource).Assembly, "SolidWorks Materials 2008.03.xslt")
                        materialDatabaseSource.StyleSheet = sourceXmlDocument
                        returnVal.Add(nodeXmlDataSource.@Id, materialDatabaseSource)
                    Case Else
                        Dim xmlSource As New XmlDataSource()
                        xmlSource.Name = nodeXmlDataSource.@Id
                        Dim styleSheetPath As String = nodeXmlDataSource.@StyleSheet
                        Dim xmlData As String = nodeXmlDataSource.@SourcePath
                        ' Path.GetDirectoryName returns an empty string for a bare file name, so
                        ' only such names get the default directory prefixed. For example, default
                        ' "C:\data" with "map.xsl" becomes "C:\data\map.xsl", while "D:\x\map.xsl"
                        ' is kept as given.
                        If String.IsNullOrEmpty(Path.GetDirectoryName(styleSheetPath)) Then
                            styleSheetPath = defaultDirectoryName & Path.DirectorySeparatorChar & styleSheetPath
                        End If
                        If String.IsNullOrEmpty(Path.GetDirectoryName(xmlData)) Then
                            xmlData = defaultDirectoryName & Path.DirectorySeparatorChar & xmlData
                        End If
                        Dim xmlDoc As New XmlDocument()
                        ' With no resolver, the load does not fetch external DTDs or entities
                        ' referenced by the stylesheet file.
                        xmlDoc.XmlResolver = Nothing
                        ' The stylesheet is loaded eagerly here, so a missing file fails creation
                        ' now. The data file path is only stored for later use.
                        xmlDoc.Load(styleSheetPath)
                        xmlSource.StyleSheet = xmlDoc
                        xmlSource.FilePath = xmlData
                        returnVal.Add(nodeXmlDataSource.@Id, xmlSource)
                End Select

            Next

        Catch ex As Exception
            ' Logs the original exception before wrapping it, so the inner cause is kept both in
            ' the trace and in InnerException.
            StructuredTraceSource.Instance.TraceData(TraceEventType.Error, 0, ex)
            Throw New DataSourceException("Failed to create data sources", ex)
        End Try

        StructuredTraceSource.Instance.TraceInformation("DataSources created successfully")
        StructuredTraceSource.Instance.Leave()
        Return returnVal
    End Function

End Class

''' <summary>
''' Common base for every table-level source created above: text, XML and material files, and
''' queries. Subclasses must supply ToXml and may override FillTable.
''' </summary>
Public MustInherit Class DataTableSource
    Implements IDataTableSource

#Region "Attributes"
    ''' <summary>
    ''' A new instance reports "TempId" until the factory or a caller assigns a real Id.
    ''' </summary>
    Private _id As String = "TempId"
    Private _name As String
    Private _description As String
    Private _tableRef As String = String.Empty
    Private _dataSource As DataSource
#End Region

#Region "Properties"
    Public Property Id() As String Implements IDataTableSource.Id
        Get
            Return _id
        End Get
        Set(ByVal value As String)
            _id = value
        End Set
    End Property

    Public Property Name() As String Implements IDataTableSource.Name
        Get
            Return _name
        End Get
        Friend Set(ByVal value As String)
            _name = value
        End Set
    End Property


    Public Property Description() As String Implements IDataTableSource.Description
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property


    Public Property TableRef() As String
        Get
            Return _tableRef
        End Get
        Set(ByVal value As String)
            _tableRef = value
        End Set
    End Property

    Public Property DataSource() As DataSource
        Get
            Return _dataSource
        End Get
        Set(ByVal value As DataSource)
            _dataSource = value
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' By default this fills nothing and returns False. Subclasses that can load data override it,
    ''' and fillData is passed through to them unchanged.
    ''' </summary>
    Public Overridable Function FillTable(ByVal table As DataTable, ByVal fillData As Boolean) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Bridges the interface member to the overridable FillTable. TryCast yields Nothing when the
    ''' table is not of the DataTable type in scope, and the overridden method then receives
    ''' Nothing.
    ''' </summary>
    Public Function FillTable1(ByVal table As System.Data.DataTable, ByVal fillData As Boolean) As Boolean Implements IDataTableSource.FillTable
        Return FillTable(TryCast(table, DataTable), fillData)
    End Function

    Public MustOverride Function ToXml() As XElement Implements IDataTableSource.ToXml
#End Region

End Class

''' <summary>
''' Observable, so bound views are notified as sources are added or removed. It also adds a lookup
''' by Id next to the inherited integer index.
''' </summary>
Public Class DataTableSourceCollection
    Inherits ObservableCollection(Of DataTableSource)

    Default Public Overloads ReadOnly Property Item(ByVal index As String) As DataTableSource
        Get
            ' Get DataTableSource by Id
            Dim get_Result = From df As DataTableSource In Me.Items.Where(Function(df) String.Equals(index, df.Id))
            ' When several sources share an Id, the first one in collection order wins; with no
            ' match the result is Nothing rather than an exception.
            If get_Result.Count() > 0 Then
                Return get_Result(0)
            End If
            Return Nothing
        End Get
    End Property
End Class

#Region "Exceptions"
''' <summary>
''' Base type for data source failures. The factory wraps build errors in it, and callers can catch
''' it to handle connection and query errors as well.
''' </summary>
Public Class DataSourceException
    Inherits ApplicationException

    Public Sub New()
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class

''' <summary>
''' Raised for database connection problems; the parameterless form supplies a generic connection
''' message.
''' </summary>
Public Class ConnectionException
    Inherits DataSourceException

    Public Sub New()
        MyBase.New("An unexpected error occurred while connecting the database.")
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class

''' <summary>
''' Raised for failures while running a query; the parameterless form supplies a generic query
''' message.
''' </summary>
Public Class QueryException
    Inherits DataSourceException

    Public Sub New()
        MyBase.New("An unexpected error occurred during a database query.")
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class
#End Region
