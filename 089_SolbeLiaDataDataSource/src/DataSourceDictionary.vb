' Builds and queries a dictionary of data sources, keyed by each source's Id attribute, from an
' XML definition. Parse empties the dictionary and then reads three kinds of child elements in a
' fixed order: file-system sources (with text, XML and material file children), database sources
' (with queries and their parameters), then XML sources. Each source is linked to a data set by
' DataSetRef where one matches. After parsing, the lookup and setter methods scan every source to
' find table sources, files, queries and parameters by reference. The lookups require a single
' match and throw when a reference is ambiguous, while the setters update every match.
Imports System.Xml
Imports SolbeLia.Library.Diagnostics
Imports TableRow = SolbeLia.Data.DataSet.TableRow
Imports SolbeLia.Library.Xml
Public Class DataSourceDictionary
  Inherits Dictionary(Of String, DataSource)
  Implements Interfaces.Data.IDataSourceDictionary

  Public Sub New()
  End Sub

  ''' <summary>
  ''' Element names are matched in the data schema namespace, so elements in any other namespace are
  ''' skipped. If DataSetRef is used, dataSets must be a DataSetDictionary, because it is cast to
  ''' that type. When materialPaths is Nothing, material sources get no file names from here.
  ''' </summary>
  Public Sub Parse(ByVal source As XElement, _
    ByVal dataSets As Interfaces.Data.IDataSetDictionary, _
    ByVal defaultDirectoryName As String, _
    ByVal materialPaths As String()) Implements Interfaces.Data.IDataSourceDictionary.Parse

    StructuredTraceSource.Instance.Enter()

    If (source Is Nothing) Then
      ' This is thrown before the Try block, so it reaches the caller unwrapped rather than as a
      ' DataSourceException.
      Throw New ArgumentNullException("source")
    End If

    ' Clear any exsisting objects
    Me.Clear()

    ' This is only an alias for Me: every Add below fills this same instance.
    Dim dataSources As DataSourceDictionary = Me

    StructuredTraceSource.Instance.TraceInformation("Creating DataSources...")

    ' Any failure inside is traced and rethrown as a DataSourceException. Sources added before the
    ' failure stay in the dictionary, since it was already cleared.
    Try
      StructuredTraceSource.Instance.Enter()
      ' ===============================================================================================
      ' Parse FileSystemDataSources
      ' -----------------------------------------------------------------------------------------------
      StructuredTraceSource.Instance.TraceInformation("Creating FileSystemDataSources...")

      Dim xNameFileSystemDataSource As XName
      Dim xNamespaceData As XNamespace


      ' Element names are qualified by the data schema namespace. Attribute names are built in the
      ' no-namespace below, which is where unprefixed XML attributes live.
      xNamespaceData = XNamespace.Get("http://www.solbelia.com/Schemas/Data.1.1.0.xsd")
      xNameFileSystemDataSource = xNamespaceData.GetName("FileSystemDataSource")

      Dim xNameX As XName
      Dim xNamespaceX As XNamespace

      xNamespaceX = XNamespace.Get("")

      ' Attributes
      xNameX = xNamespaceX.GetName("Id")
      Dim xNameName As XName = xNamespaceX.GetName("Name")
      Dim xNameDescription As XName = xNamespaceX.GetName("Description")
      Dim xNameSourceDirectoryName As XName = xNamespaceX.GetName("SourceDirectoryName")
      Dim xNameDataSetRef As XName = xNamespaceX.GetName("DataSetRef")


      ' Elements
      Dim xNameTextFile As XName = xNamespaceData.GetName("TextFile")

      ' Although grouped under elements, these are attribute names read from the child file and
      ' query elements.
      Dim xNameDataTableRef As XName = xNamespaceX.GetName("DataTableRef")
      Dim xNameFileName As XName = xNamespaceX.GetName("FileName")

      Dim xNameXmlFile As XName = xNamespaceData.GetName("XmlFile")

      Dim xNameSourceStyleSheetName As XName = xNamespaceX.GetName("StylesheetName")

      Dim xNameMaterialDataSource As XName = xNamespaceData.GetName("MaterialDataSource")


      ' ==================================================================================================================================================================================================
      For Each fileSystemElement As XElement In source.Elements(xNameFileSystemDataSource)
        Dim fileSource As FileSystemDataSource = New FileSystemDataSource

        ' AttributeValue yields Nothing for an absent attribute, so missing values become Nothing
        ' rather than raising an error here.
        fileSource.Id = My.InternalXmlHelper.AttributeValue(fileSystemElement, xNameX)
        fileSource.Name = My.InternalXmlHelper.AttributeValue(fileSystemElement, xNameName)
        fileSource.Description = My.InternalXmlHelper.AttributeValue(fileSystemElement, xNameDescription)
        fileSource.DirectoryName = My.InternalXmlHelper.AttributeValue(fileSystemElement, xNameSourceDirectoryName)

        ' A source with no SourceDirectoryName inherits the caller's folder. For example, a
        ' missing attribute with defaultDirectoryName "C:\data" gives DirectoryName "C:\data".
        If (String.IsNullOrEmpty(fileSource.DirectoryName)) Then
          fileSource.DirectoryName = defaultDirectoryName
        End If

        ' A missing or empty DataSetRef, or an id that names no known data set, leaves DataSet
        ' unset and is not an error.
        If Not String.IsNullOrEmpty(My.InternalXmlHelper.AttributeValue(fileSystemElement, xNameDataSetRef)) Then
          ' The lookup is case-sensitive or not depending on the DataSetDictionary comparer. The
          ' same attribute is read three times, so all reads see the same value.
          If CType(dataSets, DataSetDictionary).ContainsKey(My.InternalXmlHelper.AttributeValue(fileSystemElement, xNameDataSetRef)) Then
            fileSource.DataSet = CType(dataSets, DataSetDictionary)(My.InternalXmlHelper.AttributeValue(fileSystemElement, xNameDataSetRef))
          End If
        End If

        ' Children are grouped by kind, so text files are appended first, then XML files, then
        ' material sources, whatever their order in the document.
        If fileSystemElement.Elements.Count > 0 Then
          StructuredTraceSource.Instance.TraceInformation("Creating TextFiles...")
          ' Create TextFiles
          For Each textFileElement As XElement In fileSystemElement.Elements(xNameTextFile)
            Dim newTextFile As TextFile = New TextFile

            ' TableRef may stay Nothing. GetDataTableSource then falls back to the file name
            ' without its extension to match a table.
            newTextFile.TableRef = My.InternalXmlHelper.AttributeValue(textFileElement, xNameDataTableRef)
            newTextFile.FileName = My.InternalXmlHelper.AttributeValue(textFileElement, xNameFileName)

            newTextFile.Id = My.InternalXmlHelper.AttributeValue(textFileElement, xNameX)
            newTextFile.Name = My.InternalXmlHelper.AttributeValue(textFileElement, xNameName)
            newTextFile.Description = My.InternalXmlHelper.AttributeValue(textFileElement, xNameDescription)

            ' Each text file is kept in the data source's own collection. The GetDataFile and
            ' SetDataFileFileName lookups later search it by reference.
            fileSource.DataTableSources.Add(newTextFile)
          Next

          StructuredTraceSource.Instance.TraceInformation("Creating XmlFiles...")
          ' Create XmlFiles
          For Each xmlFileElement As XElement In fileSystemElement.Elements(xNameXmlFile)
            ' Create New XmlFile
            Dim newXmlFile As XmlFile = New XmlFile

            ' Default Value
            newXmlFile.TableRef = My.InternalXmlHelper.AttributeValue(xmlFileElement, xNameDataTableRef)
            newXmlFile.FileName = My.InternalXmlHelper.AttributeValue(xmlFileElement, xNameFileName)

            newXmlFile.Id = My.InternalXmlHelper.AttributeValue(xmlFileElement, xNameX)
            newXmlFile.Name = My.InternalXmlHelper.AttributeValue(xmlFileElement, xNameName)
            newXmlFile.Description = My.InternalXmlHelper.AttributeValue(xmlFileElement, xNameDescription)

            ' The stylesheet name is only stored here; nothing in this method loads it.
            newXmlFile.StyleSheetName = My.InternalXmlHelper.AttributeValue(xmlFileElement, xNameSourceStyleSheetName)

            fileSource.DataTableSources.Add(newXmlFile)
          Next

          StructuredTraceSource.Instance.TraceInformation("Creating MaterialDataSources...")
          ' Create MaterialDataSources
          For Each MaterialFile As XElement In fileSystemElement.Elements(xNameMaterialDataSource)
            ' CreateNew MaterialDatasource
            Dim materialSource As MaterialDataSource = New MaterialDataSource

            ' Default Value
            materialSource.TableRef = My.InternalXmlHelper.AttributeValue(MaterialFile, xNameDataTableRef)

            materialSource.Id = My.InternalXmlHelper.AttributeValue(MaterialFile, xNameX)
            ' Material sources take their stylesheet from a resource embedded in the assembly that
            ' defines XmlDataSource, not from the XML definition. The element's Name and
            ' Description are not read.
            materialSource.StyleSheet = XmlProcessor.GetXmlDocumentFromResource(GetType(XmlDataSource).Assembly, "SolidWorks Materials 2008.03.xslt")

            ' If material paths are provided for the MaterialDataSource, then provided paths are added to the FileNames collection.
            '
            If materialPaths IsNot Nothing Then
              Dim matFilePath As String
              Dim pathStandardcapitalization As String
              Dim standardsFileName As String

              ' Every material source receives the full list of caller-supplied paths in the same
              ' order.
              For Each materialFilePath As String In materialPaths

                ' Ensure the materials file is named using the filename standard "SolidWorks Materials 20xx.xx.sldmat"
                matFilePath = materialFilePath

                standardsFileName = IO.Path.GetFileNameWithoutExtension(materialFilePath)

                ' The base name is compared without extension and ignoring case. Replace is
                ' case-sensitive, though, so only the all-lowercase spelling is rewritten, and any
                ' other casing is added unchanged.
                If standardsFileName.Equals("solidworks materials", StringComparison.InvariantCultureIgnoreCase) Then
                  pathStandardcapitalization = materialFilePath.Replace("solidworks materials", "SolidWorks Materials")
                  matFilePath = pathStandardcapitalization
                End If

                ' The path is added whether or not it was renamed. Non-matching names pass through
                ' as given.
                materialSource.FileNames.Add(matFilePath)

              Next
            End If

            fileSource.DataTableSources.Add(materialSource)

          Next
        End If

        ' The Id attribute is the dictionary key, shared by all three source kinds. A duplicate Id
        ' throws ArgumentException, and a missing Id gives a Nothing key, which throws
        ' ArgumentNullException. Either way it is wrapped as a DataSourceException.
        dataSources.Add(My.InternalXmlHelper.AttributeValue(fileSystemElement, xNameX), fileSource)
      Next

      StructuredTraceSource.Instance.TraceInformation("Creating DatabaseDataSources...")

      ' ===============================================================================================
      ' Parse DataBaseDataSources
      ' -----------------------------------------------------------------------------------------------

      xNamespaceData = XNamespace.Get("http://www.solbelia.com/Schemas/Data.1.1.0.xsd")

      ' Elements
      Dim xNameDatabaseDataSource As XName = xNamespaceData.GetName("DatabaseDataSource")

      Dim xNameConnectionType As XName = xNamespaceX.GetName("ConnectionType")
      Dim xNameConnectionString As XName = xNamespaceX.GetName("ConnectionString")
      ' Query and Parameter are child elements in the data namespace. The other names are their
      ' attributes.
      Dim xNameQuery As XName = xNamespaceData.GetName("Query")
      Dim xNameQueryString As XName = xNamespaceX.GetName("QueryString")
      Dim xNameUpdateAutomatically As XName = xNamespaceX.GetName("UpdateAutomatically")
      Dim xNameParameter As XName = xNamespaceData.GetName("Parameter")
      Dim xNameDataType As XName = xNamespaceX.GetName("DataType")
      Dim xNameValue As XName = xNamespaceX.GetName("Value")

      ' ==================================================================================================================================================================================================
      For Each sourceDatabaseDataSource As XElement In source.Elements(xNameDatabaseDataSource)
        Dim dbSource As DataBaseDataSource = New DataBaseDataSource

        dbSource.Id = My.InternalXmlHelper.AttributeValue(sourceDatabaseDataSource, xNameX)
        dbSource.Name = My.InternalXmlHelper.AttributeValue(sourceDatabaseDataSource, xNameName)
        dbSource.Description = My.InternalXmlHelper.AttributeValue(sourceDatabaseDataSource, xNameDescription)

        ' Enum.Parse is case-sensitive here. A missing ConnectionType throws
        ' ArgumentNullException, and an unknown name throws ArgumentException; both end as
        ' DataSourceException.
        dbSource.ConnectionType = [Enum].Parse(GetType(ConnectionType), _
          My.InternalXmlHelper.AttributeValue(sourceDatabaseDataSource, xNameConnectionType))

        dbSource.ConnectionString = My.InternalXmlHelper.AttributeValue(sourceDatabaseDataSource, xNameConnectionString)

        If Not String.IsNullOrEmpty(My.InternalXmlHelper.AttributeValue(sourceDatabaseDataSource, xNameDataSetRef)) Then
          If CType(dataSets, DataSetDictionary).ContainsKey(My.InternalXmlHelper.AttributeValue(sourceDatabaseDataSource, xNameDataSetRef)) Then
            dbSource.DataSet = CType(dataSets, DataSetDictionary)(My.InternalXmlHelper.AttributeValue(sourceDatabaseDataSource, xNameDataSetRef))
          End If
        End If

        ' Database sources hold only Query children, so the collection lookups below can treat
        ' every entry as a Query.
        If sourceDatabaseDataSource.Elements.Count > 0 Then
          ' Create Query
          StructuredTraceSource.Instance.TraceInformation("Creating Queries...")
          ' The extra Enter/Leave pair nests the query and parameter trace lines one level deeper.
          StructuredTraceSource.Instance.Enter()
          For Each sourceQuery As XElement In sourceDatabaseDataSource.Elements(xNameQuery)
            Dim newQuery As Query = New Query

            newQuery.Id = My.InternalXmlHelper.AttributeValue(sourceQuery, xNameX)
            newQuery.Name = My.InternalXmlHelper.AttributeValue(sourceQuery, xNameName)
            newQuery.Description = My.InternalXmlHelper.AttributeValue(sourceQuery, xNameDescription)

            newQuery.QueryString = My.InternalXmlHelper.AttributeValue(sourceQuery, xNameQueryString)

            ' Default Value
            newQuery.TableRef = My.InternalXmlHelper.AttributeValue(sourceQuery, xNameDataTableRef)
            newQuery.UpdateAutomatically = My.InternalXmlHelper.AttributeValue(sourceQuery, xNameUpdateAutomatically)

            ' Processing
            ' I really hope your XML is correctly formatted, but I'll check for validity just in case
            If sourceQuery.Elements(xNameParameter).Count > 0 Then
              ' Create Parameters
              StructuredTraceSource.Instance.TraceInformation("Creating Parameters...")
              Dim dataParameter As Parameter

              For Each sourceParameter As XElement In sourceQuery.Elements(xNameParameter)
                dataParameter = New Parameter

                dataParameter.Id = My.InternalXmlHelper.AttributeValue(sourceParameter, xNameX)
                dataParameter.Name = My.InternalXmlHelper.AttributeValue(sourceParameter, xNameName)
                dataParameter.Description = My.InternalXmlHelper.AttributeValue(sourceParameter, xNameDescription)

                ' DataType must name a System.Data.DbType member exactly, for example "String"
                ' gives DbType.String.
                dataParameter.DataType = [Enum].Parse(GetType(DbType), _
                  My.InternalXmlHelper.AttributeValue(sourceParameter, xNameDataType))

                ' The value stays a string here. SetQueryParameterValue can later overwrite it by
                ' parameter reference.
                dataParameter.Value = My.InternalXmlHelper.AttributeValue(sourceParameter, xNameValue)

                newQuery.Parameters.Add(dataParameter)
              Next
            End If

            dbSource.DataTableSources.Add(newQuery)
          Next

          StructuredTraceSource.Instance.Leave()
        End If

        dataSources.Add(My.InternalXmlHelper.AttributeValue(sourceDatabaseDataSource, xNameX), dbSource)
      Next

      ' ===============================================================================================
      ' Parse XmlDataSources
      ' -----------------------------------------------------------------------------------------------
      StructuredTraceSource.Instance.TraceInformation("Creating DatabaseDataSources...")

      ' Elements
      Dim xNameXmlDataSource As XName = xNamespaceData.GetName("XmlDataSource")

      ' Attributes
      Dim xNameType As XName = xNamespaceX.GetName("Type")
      Dim xNameStyleSheet As XName = xNamespaceX.GetName("StyleSheet")
      Dim xNameSourcePath As XName = xNamespaceX.GetName("SourcePath")

      ' ==================================================================================================================================================================================================
      For Each sourceXmlDataSource As XElement In source.Elements(xNameXmlDataSource)
        Dim sourceType As String = My.InternalXmlHelper.AttributeValue(sourceXmlDataSource, xNameType)

        ' The comparison is exact and case-sensitive. Any other Type, including a missing one,
        ' produces a plain XmlDataSource.
        If sourceType = "Materials" Then
          Dim materialDbSource As MaterialDataBaseDataSource = New MaterialDataBaseDataSource

          ' For XML sources, the Id attribute fills Name rather than an Id property.
          materialDbSource.Name = My.InternalXmlHelper.AttributeValue(sourceXmlDataSource, xNameX)
          materialDbSource.StyleSheet = XmlProcessor.GetXmlDocumentFromResource(GetType(XmlDataSource).Assembly, "SolidWorks Materials 2008.03.xslt")

          dataSources.Add(My.InternalXmlHelper.AttributeValue(sourceXmlDataSource, xNameX), materialDbSource)

        Else
          Dim xmlSource As XmlDataSource = New XmlDataSource

          xmlSource.Name = My.InternalXmlHelper.AttributeValue(sourceXmlDataSource, xNameX)

          ' Read the stylesheet
          Dim styleSheetPath As String = My.InternalXmlHelper.AttributeValue(sourceXmlDataSource, xNameStyleSheet)
          Dim sourcePath As String = My.InternalXmlHelper.AttributeValue(sourceXmlDataSource, xNameSourcePath)

          ' the sourcePath can be provided ONLY in the DataSource NodeSet or explicitly in the DataSource, preferrably use the explict path
          If String.IsNullOrEmpty(IO.Path.GetDirectoryName(styleSheetPath)) Then
            styleSheetPath = String.Concat(defaultDirectoryName, IO.Path.DirectorySeparatorChar, styleSheetPath)
          End If

          ' The same rule applies to the data file path, and paths that include a folder are kept
          ' as given.
          If String.IsNullOrEmpty(IO.Path.GetDirectoryName(sourcePath)) Then
            sourcePath = String.Concat(defaultDirectoryName, IO.Path.DirectorySeparatorChar, sourcePath)
          End If

          Dim styleSheetDocument As XmlDocument = New XmlDocument
          ' With no resolver, external DTDs and entities referenced by the stylesheet are not
          ' fetched while loading.
          styleSheetDocument.XmlResolver = Nothing

          ' The stylesheet is read from disk during parsing, so a missing file fails the whole
          ' Parse call.
          styleSheetDocument.Load(styleSheetPath)

          xmlSource.StyleSheet = styleSheetDocument
          ' Only the path is stored; the data file itself is not opened here.
          xmlSource.FilePath = sourcePath

          dataSources.Add(My.InternalXmlHelper.AttributeValue(sourceXmlDataSource, xNameX), xmlSource)
        End If

      Next

      StructuredTraceSource.Instance.Leave()

    Catch ex As Exception
      ' The original exception is traced with event id 0 before it is wrapped, so the inner detail
      ' appears in the trace even if the caller discards it.
      StructuredTraceSource.Instance.TraceData(TraceEventType.Error, 0, ex)

      Throw New DataSourceException( _
        "Failed to create data sources", _
        ex)
    End Try

    ' These two lines run only when parsing succeeded, because the Catch always rethrows.
    StructuredTraceSource.Instance.TraceInformation("DataSources created successfully")
    StructuredTraceSource.Instance.Leave()
  End Sub

  Public Shared Function Create( _
   ByVal source As XElement, _
   ByVal dataSets As DataSetDictionary, _
   ByVal defaultDirectoryName As String, _
   Optional ByVal materialPaths As String() = Nothing) As DataSourceDictionary
    ' This is a shared entry point that hands all arguments to DataSourceFactory, with
    ' materialPaths optional.
    Return DataSourceFactory.CreateDataSources(source, dataSets, defaultDirectoryName, materialPaths)
  End Function

  ''' <summary>
  ''' Only sources whose DataSet is the table's own DataSet object, compared by reference, are
  ''' searched. A match needs exactly one table source across all of them; none gives Nothing and
  ''' several throw.
  ''' </summary>
  Public Function GetDataTableSource(ByVal table As DataTable) As DataTableSource
    Dim returnValue As List(Of DataTableSource) = New List(Of DataTableSource)
    Dim tableRef As String

    For Each source As DataSource In Values
      If (source.DataSet Is table.DataSet) Then
        For Each tableSource As DataTableSource In source.DataTableSources
          tableRef = tableSource.TableRef

          ' When TableRef is empty, a data file's name without extension stands in. For example,
          ' FileName "parts.csv" matches a table named "parts".
          If (String.IsNullOrEmpty(tableRef) And GetType(DataFile).IsAssignableFrom(tableSource.GetType)) Then
            tableRef = IO.Path.GetFileNameWithoutExtension(CType(tableSource, DataFile).FileName)
          End If

          ' The comparison is ordinal and case-sensitive, against the table's name.
          If String.Equals(tableRef, table.TableName) Then
            returnValue.Add(tableSource)
          ElseIf GetType(DataTable).IsAssignableFrom(table.GetType) Then
            ' TableRef could match the Table.Id
            If String.Equals(tableSource.TableRef, table.Id) Then
              returnValue.Add(tableSource)
            End If
          End If
        Next
      End If
    Next

    If returnValue.Count = 0 Then
      Return Nothing

    ElseIf returnValue.Count > 1 Then
      ' The message reports table.Id even if the duplicates matched on TableName.
      Throw New DataSourceException(String.Format("Found more than one DataTableSource with DataTableRef {0}", table.Id))
    End If

    Return returnValue(0)
  End Function

  ''' <summary>
  ''' Each source's collection lookup by reference contributes at most one entry. A reference found
  ''' in two different data sources throws rather than picking one.
  ''' </summary>
  Private Function GetDataTableSource(ByVal ref As String) As DataTableSource
    Dim returnValue As List(Of DataTableSource) = New List(Of DataTableSource)
    Dim tableSource As DataTableSource

    For Each itemSource As DataSource In Values
      tableSource = itemSource.DataTableSources(ref)

      If tableSource IsNot Nothing Then
        returnValue.Add(tableSource)
      End If
    Next

    If returnValue.Count = 0 Then
      Return Nothing

    ElseIf returnValue.Count > 1 Then
      Throw New DataSourceException(String.Format("Found more than one file with file ref: {0}", ref))
    Else
      Return returnValue(0)
    End If
  End Function

  Public Function GetDataFile(ByVal dataFileRef As String) As DataFile
    ' TryCast gives Nothing when the single match is not a DataFile, for example a Query. An
    ' ambiguous reference still throws first.
    Return TryCast(GetDataTableSource(dataFileRef), DataFile)
  End Function

  Public Function GetQuery(ByVal queryRef As String) As Query
    ' The same lookup as GetDataFile, so a reference that names a file returns Nothing here.
    Return TryCast(GetDataTableSource(queryRef), Query)
  End Function

  ''' <summary>
  ''' Only database sources are scanned, and parameters are searched across every query in each one.
  ''' Exactly one match is returned; none gives Nothing and more than one throws.
  ''' </summary>
  Public Function GetQueryParameter( _
    ByVal queryParameterRef As String) As Parameter

    Dim returnValue As List(Of Parameter) = New List(Of Parameter)
    Dim foundQuery As Query

    For Each _dataSource As DataSource In Values
      ' Check query parameters
      If TypeOf _dataSource Is DataBaseDataSource Then
        With CType(_dataSource, DataBaseDataSource)
          For Each _queryParameterRef As DataTableSource In .DataTableSources
            ' Parse adds only Query objects to database sources, so this cast holds for sources
            ' built there.
            foundQuery = CType(_queryParameterRef, Query)

            Dim dataParameter As Parameter = foundQuery.Parameters(queryParameterRef)

            If dataParameter IsNot Nothing Then
              returnValue.Add(dataParameter)
            End If
          Next
        End With
      End If
    Next

    If returnValue.Count = 0 Then
      Return Nothing
      ' I want to know if multiple query parameter references are found
    ElseIf returnValue.Count > 1 Then
      Throw New DataSourceException(String.Format("Found more than one query parameter with parameter ref: {0}", _
        queryParameterRef))
    End If

    ' Return the only parameter
    Return returnValue(0)
  End Function

  ''' <summary>
  ''' Only TextFile entries of file-system sources are changed, matched by Id ignoring case. XmlFile
  ''' and material entries are left alone. Every match is updated, and no match is silently ignored.
  ''' </summary>
  Public Sub SetDataFileFileName(ByVal dataFileRef As String, ByVal dataFileName As String)
    For Each _dataSource As DataSource In Values
      If TypeOf _dataSource Is FileSystemDataSource Then
        With CType(_dataSource, FileSystemDataSource)
          For Each _dataFile As DataTableSource In .DataTableSources
            If TypeOf _dataFile Is TextFile Then
              With CType(_dataFile, TextFile)
                If String.Equals(.Id, dataFileRef, StringComparison.InvariantCultureIgnoreCase) Then
                  .FileName = dataFileName
                End If
              End With
            End If
          Next
        End With
      End If
    Next
  End Sub

  ''' <summary>
  ''' Unlike GetQueryParameter, duplicates are not an error here: every parameter matching the
  ''' reference in every query receives the same value.
  ''' </summary>
  Public Sub SetQueryParameterValue(ByVal queryParameterRef As String, ByVal parameterValue As String)
    Dim _query As Query
    Dim _parameter As Parameter

    For Each _dataSource As DataSource In Values
      ' Check query parameters
      If TypeOf _dataSource Is DataBaseDataSource Then
        With CType(_dataSource, DataBaseDataSource)
          For Each _queryParameterRef As DataTableSource In .DataTableSources
            _query = CType(_queryParameterRef, Query)

            _parameter = _query.Parameters(queryParameterRef)

            If _parameter IsNot Nothing Then
              _parameter.Value = parameterValue
            End If
          Next
        End With
      End If
    Next
  End Sub

  ''' <summary>
  ''' Reads the folder of each file system data source with this name again, ignoring case.
  ''' </summary>
  Public Sub UpdateFileSystemDataSource(ByVal dataSourceName As String)
    ' OfType skips non-file-system sources. The match is on Name, not on the Id used as the
    ' dictionary key, so several sources can be refilled.
    For Each fileSource As FileSystemDataSource In Values.OfType(Of FileSystemDataSource)()
      If String.Equals(fileSource.Name, dataSourceName, StringComparison.InvariantCultureIgnoreCase) Then
        fileSource.FillDataset(True)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Interface callers reach the public overload through this, so they get the same single-match
  ''' rule and exception.
  ''' </summary>
  Private Function GetDataTableSource(ByVal table As System.Data.DataTable) As Interfaces.Data.IDataTableSource Implements Interfaces.Data.IDataSourceDictionary.GetDataTableSource
    ' Returns Nothing when the table is not of the derived DataTable type.
    Dim derivedTable As DataTable = TryCast(table, DataTable)
    If derivedTable Is Nothing Then
      Return Nothing
    End If
    Return GetDataTableSource(derivedTable)
  End Function

  Private ReadOnly Property IDataSourceDictionary_Item(ByVal key As String) As Interfaces.Data.IDataSource Implements Interfaces.Data.IDataSourceDictionary.Item
    Get
      ' The dictionary indexer throws KeyNotFoundException for an unknown key; it does not return
      ' Nothing.
      Return Me(key)
    End Get
  End Property
End Class
