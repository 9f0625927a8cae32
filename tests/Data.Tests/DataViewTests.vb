Imports SolbeLia.Data
Imports Xunit
Imports <xmlns:data="http://www.solbelia.com/Schemas/Data.1.1.0.xsd">

Public Class DataViewTests

    Private Shared Function Parts() As DataSetDictionary
        Return DataSetDictionary.Parse(
            <data:DataSets>
                <data:DataSet Id="CatalogSet" Name="Catalog">
                    <data:DataTable Id="PartsTable" Name="Parts">
                        <data:Columns>
                            <data:Column Name="Name"/>
                            <data:Column Name="Material"/>
                        </data:Columns>
                        <data:Rows>
                            <data:Row><data:Data>Bracket</data:Data><data:Data>Steel</data:Data></data:Row>
                            <data:Row><data:Data>Cover</data:Data><data:Data>Alu'minium</data:Data></data:Row>
                            <data:Row><data:Data>Hinge</data:Data><data:Data>Steel</data:Data></data:Row>
                        </data:Rows>
                    </data:DataTable>
                </data:DataSet>
            </data:DataSets>)
    End Function

    <Fact>
    Public Sub FiltersNarrowTheViewAndFollowValueChanges()
        Dim view = DirectCast(Parts().CreateDataView("CatalogSet", "PartsTable"), DataView)
        Assert.Equal(3, view.Count)

        Dim filter = DataFilter.Parse(<data:DataFilter ColumnRef="Material" Value="Steel"/>)
        view.Filters.Add(filter)
        Assert.Equal({"Bracket", "Hinge"}, view.Cast(Of DataRowView).Select(Function(r) CStr(r("Name"))).ToArray())

        filter.Value = "Alu'minium"
        Assert.Equal({"Cover"}, view.Cast(Of DataRowView).Select(Function(r) CStr(r("Name"))).ToArray())

        view.Filters.Clear()
        Assert.Equal(3, view.Count)
    End Sub

    <Fact>
    Public Sub SavedFilterReadsBackAndFilters()
        Dim view = DirectCast(Parts().CreateDataView("CatalogSet", "PartsTable"), DataView)
        Dim saved = New DataFilter With {.ColumnName = "Material", .Value = "Alu'minium"}.ToXml()
        view.Filters.Add(DataFilter.Parse(saved))
        Assert.Equal({"Cover"}, view.Cast(Of DataRowView).Select(Function(r) CStr(r("Name"))).ToArray())
    End Sub

    <Fact>
    Public Sub SortingAndSavingUnderARowFilterKeepsHiddenRows()
        Dim table = DirectCast(Parts()("CatalogSet").Tables("Parts"), SolbeLia.Data.DataTable)
        table.DefaultView.Sort = "Name DESC"
        table.DefaultView.RowFilter = "Material='Steel'"
        table.ApplySortFromDefaultView()
        Assert.Equal({"Hinge", "Cover", "Bracket"}, table.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Name"))).ToArray())
        Assert.Equal(3, table.ToXml().Descendants(GetXmlNamespace(data) + "Row").Count())
        Assert.Equal(2, table.DefaultView.Count)
    End Sub

    <Fact>
    Public Sub ViewFindsTableByNameAndFollowsRefs()
        Dim sets = Parts()
        Dim view As New DataView With {.DataSets = sets, .DataSetRef = "CatalogSet", .DataTableRef = "Parts"}
        Assert.Same(sets("CatalogSet").Tables("Parts"), view.Table)

        view.DataTableRef = "Unknown"
        Assert.Null(view.Table)
    End Sub

End Class
