Imports System.IO
Imports System.Reflection
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces.Cad
Imports Xunit
Imports <xmlns:dm="http://www.solbelia.com/Schemas/Cad/DocumentManager.1.2.0.xsd">
Imports <xmlns:fn="http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd">
Imports <xmlns:pd="http://www.solbelia.com/Schemas/Cad/ParameterDefinition.1.1.0.xsd">

''' <summary>
''' Copying through the Document Manager as the copy controller (030 CopyController) does it: the
''' documents in a document collection over the file system context, the assembly's root component flattened, new
''' names proposed by the profile's file-name definition for the components the user checks, and the profile's copy processor (024) run on a resource
''' container that holds what the add-in puts in it (the documents, its services with the document operations over the
''' SOLIDWORKS stand-in, and the Document Manager licence key its file system context has).
''' </summary>
<Collection("ServiceLocator")>
Public Class CopyStructureTests

    Private Shared Function Part(description As String) As XElement
        Return <SwDMDocument activeConfiguration="Default">
                   <Property name="Description" type="30" value=<%= description %>/>
                   <Configuration name="Default"/>
               </SwDMDocument>
    End Function

    Private Shared Function ComponentPaths(file As String) As IEnumerable(Of String)
        Return XElement.Load(file).Descendants("Component").Select(Function(c) c.@path).ToArray()
    End Function

    <Fact>
    Public Sub CopiesAnAssemblyWithItsPartsToTheProposedNamesAndRedirectsItsReferences()
        Using files As New ModelFiles()
            Dim frame = files.Write("frame.sldprt", Part("Frame"))
            Dim cover = files.Write("cover.sldprt", Part("Cover"))
            Dim assembly = files.Write("main.sldasm", <SwDMDocument activeConfiguration="Default">
                                                          <Property name="Description" type="30" value="Main"/>
                                                          <Configuration name="Default">
                                                              <Component name="frame-1" path=<%= frame %> configuration="Default"/>
                                                              <Component name="cover-1" path=<%= cover %> configuration="Default"/>
                                                          </Configuration>
                                                      </SwDMDocument>)
            Dim target = Path.Combine(files.Folder, "copies")
            Dim services As New SolbeLia.Interfaces.ServiceContainer()
            services.AddService(GetType(IDocumentContextService), files.Service)
            services.AddService(GetType(SolbeLia.Interfaces.IDocumentOperationService), New SolbeLia.SolidWorks.Services.DocumentOperationService(New Global.SolidWorks.Interop.sldworks.SldWorks()))
            Dim documents As New DocumentCollection With {.Services = services}
            Dim document = documents(assembly)
            Dim root As New RootComponent(document, CType(document.ActiveConfiguration, Configuration))
            Dim profile = <?xml version="1.0"?>
                          <Profile>
                              <pd:ParameterDefinition Id="Description" ParameterPath="Description@CustomProperties"/>
                              <fn:FileNameDefinitions>
                                  <fn:FileNameDefinition Id="Model">
                                      <fn:String Value="P100-"/>
                                      <fn:Parameter ParameterRef="Description"/>
                                  </fn:FileNameDefinition>
                              </fn:FileNameDefinitions>
                              <fn:DirectoryNameDefinitions/>
                          </Profile>
            Dim generator As New FileNameGenerator(profile.Root.<fn:FileNameDefinitions>.First, profile.Root.<fn:DirectoryNameDefinitions>.First)
            Dim components = root.Flatten(False, True, False)
            For Each component In components
                ComponentProcessor.SetIsChecked(component.Data, True)
                CopyModelStructureProcessor.SetProposedNewFileName(component.Data, generator.GetProposedFileNameFor(component, "Model"))
            Next
            Dim fileSystem = files.Service.GetContext(DocumentContextType.FileSystem)
            Dim container As New SolbeLia.ObveVik.Resources.ResourceContainer()
            ' The container's dictionary is WPF's ResourceDictionary, which this project can't name.
            Dim resources As Object = GetType(SolbeLia.ObveVik.Resources.ResourceContainer).GetProperty("Resources").GetValue(container)
            resources.Add("Documents", documents)
            resources.Add("ServiceContainer", services)
            resources.Add("DocumentManagerLicenseKey", GetType(SolbeLia.SolidWorks.FileSystem.DocumentContext).GetField("_licenseKey", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(fileSystem))
            Dim processor = DirectCast(ComponentProcessorFactory.CreateProcessor(
                <dm:ComponentProcessorDefinition AssemblyLocation=<%= GetType(ComponentProcessor).Assembly.Location %> ClassName="SolbeLia.Cad.CopyModelStructureProcessor"/>), CopyModelStructureProcessor)
            processor.ApplyComponentRules = False
            processor.FlattenedComponents = components
            processor.TargetFolderPath = target

            processor.Execute(DirectCast(container, SolbeLia.Interfaces.IResourceContainer), root)

            Assert.Equal(ComponentProcessorResult.NoErrors, ComponentProcessor.GetResult(processor))
            Assert.Equal({"P100-Cover.sldprt", "P100-Frame.sldprt", "P100-Main.sldasm"}, Directory.GetFiles(target).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
            Assert.Equal({Path.Combine(target, "P100-Frame.sldprt"), Path.Combine(target, "P100-Cover.sldprt")}, ComponentPaths(Path.Combine(target, "P100-Main.sldasm")))
            Assert.Equal({frame, cover}, ComponentPaths(assembly))
        End Using
    End Sub

End Class
