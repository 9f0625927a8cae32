Imports System.IO
Imports System.Threading
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.SolidWorks.Common
Imports SolidWorks.Interop.swconst
Imports Xunit
Imports FileSystem = SolbeLia.SolidWorks.FileSystem

Public Class FileSystemTests

    Friend Shared Function Part() As XElement
        Return <SwDMDocument activeConfiguration="Default">
                   <Property name="Material" value="Steel"/>
                   <Setting id="0" value="3"/>
                   <Configuration name="Default">
                       <Property name="Description" value="Plate 10"/>
                   </Configuration>
                   <CutListItem name="Plate" type="swDMCutListType_SolidBody" quantity="2">
                       <Property name="LENGTH" value="100"/>
                   </CutListItem>
               </SwDMDocument>
    End Function

    ' [L8] 3: read and write a file offline: document and configuration properties, cut-list
    ' items, a property written, saved and read again from the file.
    <Fact>
    Public Sub ReadsAndWritesPartOffline()
        Using host As New FileSystemHost()
            Dim path = host.Write("plate.sldprt", Part())
            Dim doc = host.CreateContext().GetDocument(path)
            doc.Read(CancellationToken.None)

            Assert.Contains("Default", doc.Configurations.Keys)
            Assert.Equal("Plate 10", doc.Parameter("Description@CustomProperties", "Default").Expression)
            Assert.Equal("100", doc.Parameter("LENGTH@CustomProperties@Plate").Expression)
            doc.OpenConnection(True)
            Assert.Equal({1, 2}, CType(doc, FileSystem.Document).GetCutListItems("Default").Select(Function(r) r.Index))

            doc.OpenConnection(False)
            Dim material = CType(doc.Parameter("Material@CustomProperties"), SolbeLia.Cad.Parameter)
            material.Expression = "Aluminium"
            Assert.True(material.Commit())
            Assert.True(doc.Save())
            doc.Dispose()

            Dim again = host.CreateContext().GetDocument(path)
            again.Read(CancellationToken.None)
            Assert.Equal("Aluminium", again.Parameter("Material@CustomProperties").Expression)
        End Using
    End Sub

    ' [L8] 3: the references of an assembly's configuration, read through its reference reader.
    <Fact>
    Public Sub ReadsAssemblyReferences()
        Using host As New FileSystemHost()
            Dim partPath = host.Write("plate.sldprt", Part())
            Dim assembly = host.Write("frame.sldasm",
                <SwDMDocument activeConfiguration="Default">
                    <Configuration name="Default">
                        <Component name="plate-1" path=<%= partPath %> configuration="Default"/>
                        <Component name="plate-2" path=<%= partPath %> configuration="Default" suppressed="true"/>
                    </Configuration>
                </SwDMDocument>)
            Dim doc = host.CreateContext().GetDocument(assembly)
            doc.Read(CancellationToken.None)

            Dim references = doc.Configurations("Default").CreateReferenceReader().Read(CancellationToken.None).ToList()
            Assert.Equal({"plate-1", "plate-2"}, references.Select(Function(r) r.Name))
            Assert.Equal({False, True}, references.Select(Function(r) r.IsSuppressed))
            Assert.Equal(partPath, references(0).ReferencedDocumentPath)
        End Using
    End Sub

    ' A part used twice in an assembly keeps its quantity when the assembly's components are read again.
    <Fact>
    Public Sub ComponentQuantityStaysWhenTheAssemblyIsInvalidated()
        Using host As New FileSystemHost()
            Dim partPath = host.Write("plate.sldprt", Part())
            Dim assembly = host.Write("frame.sldasm",
                <SwDMDocument activeConfiguration="Default">
                    <Configuration name="Default">
                        <Component name="plate-1" path=<%= partPath %> configuration="Default"/>
                        <Component name="plate-2" path=<%= partPath %> configuration="Default"/>
                    </Configuration>
                </SwDMDocument>)
            Dim service As New SolbeLia.Cad.DocumentContextService()
            service.AddContext(New FileSystem.DocumentContext(service, "placeholder-licence-key"))
            Dim services As New SolbeLia.Interfaces.ServiceContainer()
            services.AddService(GetType(IDocumentContextService), service)
            Dim documents As New SolbeLia.Cad.DocumentCollection With {.Services = services}
            Dim document = documents(assembly)
            Dim root As New SolbeLia.Cad.RootComponent(document, CType(document.ActiveConfiguration, SolbeLia.Cad.Configuration))
            Assert.Equal(2, root.ChildComponents.Single().Count)

            document.Invalidate()

            Assert.Equal(2, root.ChildComponents.Single().Count)
        End Using
    End Sub

    ' [L8] 3: a revision table whose header is at the bottom is read from the bottom up.
    <Fact>
    Public Sub ReadsRevisionsBottomUpUnderBottomHeader()
        Using host As New FileSystemHost()
            Dim drawing = host.Write("plate.slddrw",
                <SwDMDocument>
                    <Table name="Revisions" type="swDmTableTypeRevision" headerStyle="swDmTableHeaderStyleBottom">
                        <Column type="swDmColumnTypeRevision"/><Column type="swDmColumnTypeDescription"/>
                        <Row><Cell>B</Cell><Cell>second</Cell></Row>
                        <Row><Cell>A</Cell><Cell>first</Cell></Row>
                        <Row><Cell>REV</Cell><Cell>DESCRIPTION</Cell></Row>
                    </Table>
                </SwDMDocument>)
            Dim doc = host.CreateContext().GetDocument(drawing)

            Assert.Equal({"A:first", "B:second"}, doc.ReadRevisions().Select(Function(r) r.Name & ":" & r.Description))
        End Using
    End Sub

    ' A drawing whose sheet holds no views still gets its sheet feature.
    <Fact>
    Public Sub ReadsTheSheetOfADrawingWithoutViews()
        Using host As New FileSystemHost()
            Dim doc = host.CreateContext().GetDocument(host.Write("blank.slddrw", <SwDMDocument><Sheet name="Sheet1"/></SwDMDocument>))
            doc.Read(CancellationToken.None)

            Assert.Equal({"Sheet1"}, doc.Features.Values.OfType(Of IDrawingSheet)().Select(Function(s) s.Name))
        End Using
    End Sub

    ' [L8] 3: a file that isn't there.
    <Fact>
    Public Sub MissingFileIsNotFound()
        Using host As New FileSystemHost()
            Dim context = host.CreateContext()
            Dim path = IO.Path.Combine(host.Folder, "missing.sldprt")

            Assert.False(context.DocumentExists(path))
            Assert.Equal(path, Assert.Throws(Of FileNotFoundException)(Function() context.GetDocument(path)).Message)
        End Using
    End Sub

    ' [L7] 4: the document settings listed from the CAD system's integer and toggle preferences,
    ' and one read through the Document Manager's own setting of the same name.
    <Fact>
    Public Sub ListsSettingsAndReadsThemThroughDocumentManager()
        Using host As New FileSystemHost()
            Dim doc = host.CreateContext().GetDocument(host.Write("plate.sldprt", Part()))
            doc.Read(CancellationToken.None)

            Dim settings = doc.Features("DocumentSettings").Parameters
            Dim offered = [Enum].GetNames(GetType(swUserPreferenceIntegerValue_e)).Concat([Enum].GetNames(GetType(swUserPreferenceToggle_e)))
            Assert.Equal(offered.Select(Function(n) n.Substring(2)).OrderBy(Function(n) n), settings.Keys.OrderBy(Function(n) n))
            Assert.Subset(SettingNames.GetAllSettingNames().ToHashSet(), settings.Keys.ToHashSet())
            Assert.Equal(0, SettingNames.GetCompatibleDocMgrApiSettings().Single(Function(s) s.Item1 = "UnitsLinear").Item2)
            Assert.Equal("INCHES", doc.Parameter("UnitsLinear@DocumentSettings").Expression)
        End Using
    End Sub

End Class
