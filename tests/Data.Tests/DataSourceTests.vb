Imports System.IO
Imports SolbeLia.Data
Imports SolbeLia.Data.DataSource
Imports Xunit
Imports <xmlns:data="http://www.solbelia.com/Schemas/Data.1.1.0.xsd">

Public Class DataSourceTests
    Implements IDisposable

    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "SolbeLiaDataTests-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(_dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_dir, True)
    End Sub

    ''' <summary>
    ''' Parses the data sets and then the data sources bound to them, as a profile is loaded.
    ''' </summary>
    Private Function Load(dataSets As XElement, dataSources As XElement, ByRef sources As DataSourceDictionary) As DataSetDictionary
        Dim sets = DataSetDictionary.Parse(dataSets)
        sources = New DataSourceDictionary()
        DirectCast(sources, SolbeLia.Interfaces.Data.IDataSourceDictionary).Parse(dataSources, sets, _dir, Nothing)
        Return sets
    End Function

    <Fact>
    Public Sub TablesFillFromTextFileAndXmlFileThroughStyleSheet()
        File.WriteAllText(Path.Combine(_dir, "parts.txt"), "' parts" & vbLf & "set separator ;" & vbLf & "1;Bracket" & vbLf & vbLf & "2;Cover" & vbLf)
        File.WriteAllText(Path.Combine(_dir, "stock.xml"), "<stock><item code=""B1"" count=""4""/><item code=""C2"" count=""7""/></stock>")
        Dim styleSheet =
            <xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
                <xsl:param name="SourceFileNameWithoutExtension"/>
                <xsl:template match="/stock">
                    <data:DataTable>
                        <data:Columns>
                            <data:Column Name="Code"/>
                            <data:Column Name="Count" DataType="Int32"/>
                            <data:Column Name="File"/>
                        </data:Columns>
                        <data:Rows>
                            <xsl:for-each select="item">
                                <data:Row>
                                    <data:Data><xsl:value-of select="@code"/></data:Data>
                                    <data:Data><xsl:value-of select="@count"/></data:Data>
                                    <data:Data><xsl:value-of select="$SourceFileNameWithoutExtension"/></data:Data>
                                </data:Row>
                            </xsl:for-each>
                        </data:Rows>
                    </data:DataTable>
                </xsl:template>
            </xsl:stylesheet>
        styleSheet.Save(Path.Combine(_dir, "stock.xslt"))

        Dim sources As DataSourceDictionary = Nothing
        Dim sets = Load(
            <data:DataSets>
                <data:DataSet Id="Catalog" Name="Catalog">
                    <data:DataTable Id="PartsTable" Name="Parts">
                        <data:Columns>
                            <data:Column Id="PartId" Name="Id" DataType="Int32"/>
                            <data:Column Id="PartName" Name="Name"/>
                        </data:Columns>
                        <data:Rows/>
                    </data:DataTable>
                    <data:DataTable Id="StockTable" Name="Stock"/>
                </data:DataSet>
            </data:DataSets>,
            <data:DataSources>
                <data:FileSystemDataSource Id="Files" Name="Files" DataSetRef="Catalog">
                    <data:TextFile Id="PartsFile" DataTableRef="PartsTable" FileName="parts.txt"/>
                    <data:XmlFile Id="StockFile" DataTableRef="StockTable" FileName="stock.xml" StylesheetName="stock.xslt"/>
                </data:FileSystemDataSource>
            </data:DataSources>, sources)

        For Each table As SolbeLia.Data.DataTable In sets("Catalog").Tables
            table.Update()
        Next

        Dim parts = sets("Catalog")("Parts")
        Assert.Equal({"1 Bracket", "2 Cover"}, parts.Rows.Cast(Of DataRow).Select(Function(r) r("Id").ToString() & " " & CStr(r("Name"))).ToArray())
        Assert.Equal(GetType(Integer), parts.Columns("Id").DataType)
        Dim stock = sets("Catalog")("StockTable")
        Assert.Equal({"B1 4 stock", "C2 7 stock"}, stock.Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)).ToArray())
        Assert.Equal(GetType(Integer), stock.Columns("Count").DataType)
    End Sub

    <Fact>
    Public Sub FolderListingGivesOneTablePerTextFile()
        Dim folder = Directory.CreateDirectory(Path.Combine(_dir, "lists")).FullName
        File.WriteAllText(Path.Combine(folder, "bolts.txt"), "M6=10" & vbLf & "M8=12" & vbLf)
        File.WriteAllText(Path.Combine(folder, "nuts.txt"), "M6=5" & vbLf)

        Dim sources As DataSourceDictionary = Nothing
        Dim sets = Load(
            <data:DataSets><data:DataSet Id="Lists" Name="Lists"/></data:DataSets>,
            <data:DataSources><data:FileSystemDataSource Id="Folder" DataSetRef="Lists" SourceDirectoryName=<%= folder %>/></data:DataSources>, sources)

        sets("Lists").Update()

        Dim tables = sets("Lists").Tables.Cast(Of System.Data.DataTable).OrderBy(Function(t) t.TableName).ToList()
        Assert.Equal({"bolts", "nuts"}, tables.Select(Function(t) t.TableName).ToArray())
        Assert.Equal({"M6=10", "M8=12"}, tables(0).Rows.Cast(Of DataRow).Select(Function(r) String.Join("=", r.ItemArray)).ToArray())
        Assert.Equal(2, sources("Folder").DataTableSources.Count)
    End Sub

    <Fact>
    Public Sub TextFileWithoutTableRefFillsTheTableNamedAfterIt()
        File.WriteAllText(Path.Combine(_dir, "bolts.txt"), "M6=10" & vbLf & "M8=12" & vbLf)
        Dim sources As DataSourceDictionary = Nothing
        Dim sets = Load(
            <data:DataSets><data:DataSet Id="Lists" Name="Lists"><data:DataTable Id="BoltsTable" Name="bolts"/></data:DataSet></data:DataSets>,
            <data:DataSources><data:FileSystemDataSource Id="Files" DataSetRef="Lists"><data:TextFile Id="BoltsFile" FileName="bolts.txt"/></data:FileSystemDataSource></data:DataSources>, sources)

        Dim bolts = DirectCast(sets("Lists")("bolts"), SolbeLia.Data.DataTable)
        bolts.Update()

        Assert.Equal({"M6=10", "M8=12"}, bolts.Rows.Cast(Of DataRow).Select(Function(r) String.Join("=", r.ItemArray)).ToArray())
    End Sub

    <OdbcFact>
    Public Sub QueryFillsTableThroughOdbcWithParameter()
        Dim sources As DataSourceDictionary = Nothing
        Dim sets = Load(
            <data:DataSets><data:DataSet Id="Db" Name="Db"><data:DataTable Id="SteelParts" Name="SteelParts"/></data:DataSet></data:DataSets>,
            <data:DataSources>
                <data:DatabaseDataSource Id="Parts" Name="Parts" ConnectionType="Odbc" ConnectionString=<%= OdbcServer.ConnectionString %> DataSetRef="Db">
                    <data:Query Id="SteelQuery" Name="Steel" DataTableRef="SteelParts" UpdateAutomatically="False"
                        QueryString="SELECT id, name FROM parts WHERE material = ? ORDER BY id">
                        <data:Parameter Id="Material" Name="material" DataType="String" Value="Steel"/>
                    </data:Query>
                </data:DatabaseDataSource>
            </data:DataSources>, sources)

        Dim table = DirectCast(sets("Db")("SteelParts"), SolbeLia.Data.DataTable)
        table.Update()

        Assert.Equal({"1 Bracket", "3 Hinge"}, table.Rows.Cast(Of DataRow).Select(Function(r) r("id").ToString() & " " & CStr(r("name"))).ToArray())
    End Sub

    <Fact>
    Public Sub MaterialDatabasesFillOneTable()
        Dim steel = Path.Combine(_dir, "steel.sldmat")
        Dim plastics = Path.Combine(_dir, "plastics.sldmat")
        File.WriteAllText(steel, "<m:materials xmlns:m=""http://www.solidworks.com/sldmaterials"" version=""2008.03""><classification name=""Steel""><material name=""AISI 304"" description=""Stainless""/><material name=""S235""/></classification></m:materials>")
        File.WriteAllText(plastics, "<m:materials xmlns:m=""http://www.solidworks.com/sldmaterials"" version=""2008.03""><classification name=""Plastics""><material name=""ABS""/></classification></m:materials>")

        Dim sources As New DataSourceDictionary()
        Dim sets = DataSetDictionary.Parse(<data:DataSets><data:DataSet Id="Mat" Name="Mat"><data:DataTable Id="MaterialTable" Name="Materials"/></data:DataSet></data:DataSets>)
        sources.Parse(<data:DataSources><data:FileSystemDataSource Id="Files" DataSetRef="Mat"><data:MaterialDataSource Id="Materials" DataTableRef="MaterialTable"/></data:FileSystemDataSource></data:DataSources>,
                      sets, _dir, {steel, plastics})

        Dim table = DirectCast(sets("Mat")("Materials"), SolbeLia.Data.DataTable)
        table.Update()

        Assert.Equal({"steel Steel AISI 304 Stainless", "steel Steel S235 ", "plastics Plastics ABS "},
                     table.Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)).ToArray())
    End Sub

    <Fact>
    Public Sub MissingTextFileEmptiesTableAndReportsFalse()
        Dim sources As DataSourceDictionary = Nothing
        Dim sets = Load(
            <data:DataSets>
                <data:DataSet Id="Catalog" Name="Catalog">
                    <data:DataTable Id="PartsTable" Name="Parts">
                        <data:Columns><data:Column Name="Name"/></data:Columns>
                        <data:Rows><data:Row><data:Data>Old</data:Data></data:Row></data:Rows>
                    </data:DataTable>
                </data:DataSet>
            </data:DataSets>,
            <data:DataSources>
                <data:FileSystemDataSource Id="Files" DataSetRef="Catalog">
                    <data:TextFile Id="PartsFile" DataTableRef="PartsTable" FileName="missing.txt"/>
                </data:FileSystemDataSource>
            </data:DataSources>, sources)
        Dim table = DirectCast(sets("Catalog")("Parts"), SolbeLia.Data.DataTable)

        Assert.False(sources.GetDataTableSource(table).FillTable(table, True))
        Assert.Equal(0, table.Rows.Count)
    End Sub

    <Fact>
    Public Sub MissingStyleSheetOfXmlDataSourceFailsParse()
        Dim sources As New DataSourceDictionary()
        Dim ex = Assert.Throws(Of DataSourceException)(
            Sub() sources.Parse(<data:DataSources><data:XmlDataSource Id="Tree" StyleSheet="missing.xslt" SourcePath="tree.xml"/></data:DataSources>,
                                New DataSetDictionary(), _dir, Nothing))
        Assert.IsType(Of FileNotFoundException)(ex.InnerException)
    End Sub

End Class
