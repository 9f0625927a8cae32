Imports System.IO
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.SolidWorks.PdmWorkgroup
Imports Xunit

Public Class PdmWorkgroupTests
    Implements IDisposable

    Private ReadOnly _root As String = Path.Combine(Path.GetTempPath(), "pdmw-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(_root, "Shop"))
        Dim vault = <Vault>
                        <User name="anna" password="a1"/>
                        <User name="olli" password="o1"/>
                        <Document name="bracket.sldprt" number="1001" owner="">
                            <Property name="Material" value="Steel"/>
                        </Document>
                        <Document name="plate.sldprt" number="1002" owner="olli">
                            <Property name="Material" value="Steel"/>
                        </Document>
                        <Document name="frame.sldasm" number="1003" owner="">
                            <Property name="Material" value="-"/>
                        </Document>
                    </Vault>
        vault.Save(Path.Combine(_root, "Shop", "vault.xml"))
        Environment.SetEnvironmentVariable("PDMWORKS_VAULTS", _root)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("PDMWORKS_VAULTS", Nothing)
        Directory.Delete(_root, True)
    End Sub

    Private Shared Function SearchSteel(connection As IPDMWVaultConnection) As List(Of PDMWSearchResult)
        Dim options As New PDMWSearchOptions With {.IgnoreCase = True}
        options.SearchCriterias.Add(New PDMWSearchCriteriaData With {.PropertyRef = 7, .PropertyName = "Material", .ConditionRef = 2, .Value = "steel"})
        Return connection.Search(options).ToList()
    End Function

    ' [L8] 9: connect, search, take ownership, write a property, release ownership.
    <Fact>
    Public Sub SearchesTakesOwnershipAndWritesProperty()
        Dim connection = Helper.CreateConnection()
        connection.Login("anna", "a1", "Shop", 40000, 40001)
        Dim found = SearchSteel(connection)
        Assert.Equal({"bracket.sldprt", "plate.sldprt"}, found.Select(Function(r) r.Name))

        Dim bracket = found(0).Document
        Assert.True(bracket.TakeOwnership())
        Assert.Equal("anna", bracket.Owner)
        bracket.Properties.Single(Function(p) p.Name = "Material").Value = "Aluminium"
        Assert.True(bracket.ReleaseOwnership())
        connection.Logout()

        Dim again = Helper.CreateConnection()
        again.Login("olli", "o1", "Shop", 40000, 40001)
        Assert.Equal({"plate.sldprt"}, SearchSteel(again).Select(Function(r) r.Name))
    End Sub

    ' [L8] 9: a document another user owns cannot be taken; the vault's result code is kept.
    <Fact>
    Public Sub TakingAnotherUsersDocumentFails()
        Dim connection = Helper.CreateConnection()
        connection.Login("anna", "a1", "Shop", 40000, 40001)
        Dim plate = SearchSteel(connection).Single(Function(r) r.Name = "plate.sldprt").Document

        Dim ex = Assert.Throws(Of OwnershipException)(Function() plate.TakeOwnership())
        Assert.Equal(1, ex.Result)
        Assert.Equal("olli", plate.Owner)
    End Sub

End Class
