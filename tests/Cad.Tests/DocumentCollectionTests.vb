Imports System.IO
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces.Cad
Imports Xunit
Imports <xmlns:fn="http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd">
Imports <xmlns:pd="http://www.solbelia.com/Schemas/Cad/ParameterDefinition.1.1.0.xsd">

Public Class DocumentCollectionTests

    ''' <summary>
    ''' A document collection whose documents come from a file-system context of a context service.
    ''' </summary>
    Private Shared Function CreateDocuments(files As FakeContext) As DocumentCollection
        Dim service As New DocumentContextService()
        service.AddContext(files)
        Dim services As New SolbeLia.Interfaces.ServiceContainer()
        services.AddService(GetType(IDocumentContextService), service)
        Return New DocumentCollection With {.Services = services}
    End Function

    ' Job 1: file and folder names proposed for a component from the profile's definitions.
    <Fact>
    Public Sub ProposesFileAndFolderNamesFromTheParametersOfAComponent()
        Dim files As New FakeContext(DocumentContextType.FileSystem)
        Dim bracket = files.Add(Path.Combine("parts", "bracket.sldprt"))
        bracket.Values("Description@CustomProperties") = "Bracket"
        Dim documents = CreateDocuments(files)
        Dim profile = <?xml version="1.0"?>
                      <Profile>
                          <pd:ParameterDefinition Id="Description" ParameterPath="Description@CustomProperties"/>
                          <fn:FileNameDefinitions>
                              <fn:FileNameDefinition Id="Part">
                                  <fn:Parameter ParameterRef="Description"/>
                                  <fn:Separator Value="-"/>
                                  <fn:String Value="01"/>
                              </fn:FileNameDefinition>
                          </fn:FileNameDefinitions>
                          <fn:DirectoryNameDefinitions>
                              <fn:DirectoryNameDefinition Id="Part">
                                  <fn:String Value="released"/>
                                  <fn:DirectorySeparator/>
                                  <fn:Parameter ParameterRef="Description"/>
                              </fn:DirectoryNameDefinition>
                          </fn:DirectoryNameDefinitions>
                      </Profile>
        Dim generator As New FileNameGenerator(profile.Root.<fn:FileNameDefinitions>.First, profile.Root.<fn:DirectoryNameDefinitions>.First)

        Dim component As New RootComponent(documents(bracket.FullPath), Nothing)

        Assert.Same(bracket, component.ReferencedDocument)
        Assert.Equal("Bracket-01.sldprt", generator.GetProposedFileNameFor(component, "Part"))
        Assert.Equal("released" & Path.DirectorySeparatorChar & "Bracket", generator.GetProposedDirectoryNameFor(component, "Part"))
        Assert.Null(generator.GetProposedFileNameFor(component, "Assembly"))
    End Sub

    ' Job 3 across a document collection: edits in two documents are gathered, reported, committed and saved.
    <Fact>
    Public Sub CommitsTheEditsGatheredFromItsDocuments()
        Dim files As New FakeContext(DocumentContextType.FileSystem)
        Dim first = files.Add(Path.Combine("parts", "first.sldprt"))
        Dim second = files.Add(Path.Combine("parts", "second.sldprt"))
        first.Values("Description@CustomProperties") = "Bracket"
        second.Values("Description@CustomProperties") = "Plate"
        Dim documents = CreateDocuments(files)
        Dim reported As New List(Of IParameter)
        AddHandler documents.DocumentParameterValueChanged, Sub(s, e) reported.Add(e.Parameter)

        Dim p1 = documents(first.FullPath).Parameter("Description@CustomProperties")
        p1.Value = "Bracket, welded"
        documents(second.FullPath).Parameter("Description@CustomProperties").Value = "Plate, bent"

        Assert.Equal(2, documents.UncommittedChangesCount)
        Assert.Contains(p1, reported)
        Assert.Equal("Bracket", first.Values("Description@CustomProperties"))

        documents.CommitChanges()

        Assert.Equal("Bracket, welded", first.Values("Description@CustomProperties"))
        Assert.Equal("Plate, bent", second.Values("Description@CustomProperties"))
        Assert.Equal({1, 1}, {first.Saves, second.Saves})
        Assert.Equal(0, documents.UncommittedChangesCount)
        Assert.Empty(documents.UncommittedChanges)
    End Sub

    <Fact>
    Public Sub ClearedThroughItsBaseTypeItNoLongerReportsItsFormerDocuments()
        Dim files As New FakeContext(DocumentContextType.FileSystem)
        Dim first = files.Add(Path.Combine("parts", "first.sldprt"))
        first.Values("Description@CustomProperties") = "Bracket"
        Dim documents = CreateDocuments(files)
        Dim document = documents(first.FullPath)
        Dim reported As New List(Of IParameter)
        AddHandler documents.DocumentParameterValueChanged, Sub(s, e) reported.Add(e.Parameter)

        CType(documents, ObjectModel.ObservableCollection(Of Document)).Clear()
        document.Parameter("Description@CustomProperties").Value = "Plate"

        Assert.Empty(documents)
        Assert.Empty(reported)
        Assert.Equal(0, documents.UncommittedChangesCount)
    End Sub

    <Fact>
    Public Sub OnlyAMaterialParameterIsTakenForAMaterialChange()
        Dim files As New FakeContext(DocumentContextType.FileSystem)
        Dim part = files.Add(Path.Combine("parts", "part.sldprt"))
        Dim documents = CreateDocuments(files)
        Dim material = CType(documents(part.FullPath).Parameter("Material@ObveVikMaterialData"), Parameter)
        Dim description = CType(documents(part.FullPath).Parameter("Description@CustomProperties"), Parameter)
        material.Value = "Steel"
        description.Value = "Plate"

        Assert.True(documents.HasMaterialChanges())
        Assert.True(documents.IsMateriaParameterFeature(material))
        Assert.False(documents.IsMateriaParameterFeature(description))
    End Sub

    ' A material change made without a configuration in a configuration-specific document is set in the document's form.
    <Fact>
    Public Sub SetsSpecialAttributesForAMaterialChangeWithoutAConfiguration()
        Dim files As New FakeContext(DocumentContextType.FileSystem)
        Dim part = files.Add(Path.Combine("parts", "part.sldprt"))
        Dim documents = CreateDocuments(files)
        Dim document = documents(part.FullPath)
        document.Behavior = SolbeLia.Interfaces.ConfigurationBehavior.ConfigurationSpecific
        document.Parameter("Material@ObveVikMaterialData").Value = "Steel"
        document.Parameter("Description@CustomProperties").Value = "Plate"

        documents.SetSpecialAttributes(New Dictionary(Of String, String) From {{"Weight", "CW_ConfigSpecific"}})

        Dim weight = CType(document.Parameter("CW_ConfigSpecific@CustomProperties"), SolbeLia.Interfaces.IParameter)
        Assert.Equal("""Weight@" & part.FileName & """", weight.Value.Expression)
    End Sub
End Class
