Imports System.IO
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces.Cad
Imports Xunit
Imports <xmlns:fn="http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd">
Imports <xmlns:pd="http://www.solbelia.com/Schemas/Cad/ParameterDefinition.1.1.0.xsd">

''' <summary>
''' Issue 26 item 9: the copy pipeline over the Document Manager (the copy controller's, 030 CopyController with 024
''' CopyModelStructureProcessor): the documents of a document collection read through the file system context, the
''' assembly's root component flattened to its parts, new names proposed from the profile's file-name definitions.
''' </summary>
<Collection("ServiceLocator")>
Public Class CopyStructureTests

    Private Shared Function Part(description As String) As XElement
        Return <SwDMDocument activeConfiguration="Default">
                   <Property name="Description" type="swDmCustomInfoText" value=<%= description %>/>
                   <Configuration name="Default"/>
               </SwDMDocument>
    End Function

    <Fact>
    Public Sub AnOfflineAssemblyFlattensToItsPartsAndTheirNamesComeFromTheirProperties()
        Using files As New ModelFiles()
            Dim frame = files.Write("frame.sldprt", Part("Frame"))
            Dim cover = files.Write("cover.sldprt", Part("Cover"))
            Dim assembly = files.Write("main.sldasm", <SwDMDocument activeConfiguration="Default">
                                                          <Configuration name="Default">
                                                              <Component name="frame-1" path=<%= frame %> configuration="Default"/>
                                                              <Component name="cover-1" path=<%= cover %> configuration="Default"/>
                                                          </Configuration>
                                                      </SwDMDocument>)
            Dim services As New SolbeLia.Interfaces.ServiceContainer()
            services.AddService(GetType(IDocumentContextService), files.Service)
            Dim documents As New DocumentCollection With {.Services = services}
            Dim document = documents(assembly)
            Dim root As New RootComponent(document, CType(document.ActiveConfiguration, Configuration))

            Dim components = root.Flatten(False, True, False)

            Assert.Equal({"main.sldasm", "frame.sldprt", "cover.sldprt"}, components.Select(Function(c) c.ReferencedDocument.FileName))
            Dim profile = <?xml version="1.0"?>
                          <Profile>
                              <pd:ParameterDefinition Id="Description" ParameterPath="Description@CustomProperties"/>
                              <fn:FileNameDefinitions>
                                  <fn:FileNameDefinition Id="Part">
                                      <fn:String Value="P100-"/>
                                      <fn:Parameter ParameterRef="Description"/>
                                  </fn:FileNameDefinition>
                              </fn:FileNameDefinitions>
                              <fn:DirectoryNameDefinitions/>
                          </Profile>
            Dim generator As New FileNameGenerator(profile.Root.<fn:FileNameDefinitions>.First, profile.Root.<fn:DirectoryNameDefinitions>.First)
            Assert.Equal({"P100-Frame.sldprt", "P100-Cover.sldprt"}, components.Skip(1).Select(Function(c) generator.GetProposedFileNameFor(c, "Part")))
        End Using
    End Sub

End Class
