Imports System.IO
Imports SolbeLia.Cad
Imports Xunit

''' <summary>
''' Job 2, the part of it that runs under Mono: the factory builds the copy pipeline from its
''' profile definition. Running it (ComponentProcessor.Execute) is joined, not run: each step writes
''' the component's status through the processor's Dispatcher, which Mono's WindowsBase leaves unset.
''' </summary>
Public Class ComponentProcessorFactoryTests

    Private Shared ReadOnly Dm As XNamespace = "http://www.solbelia.com/Schemas/Cad/DocumentManager.1.2.0.xsd"

    Private Shared Function Definition(className As String, ParamArray content As Object()) As XElement
        Return New XElement(Dm + "ComponentProcessorDefinition",
                            New XAttribute("AssemblyLocation", GetType(ComponentProcessor).Assembly.Location),
                            New XAttribute("ClassName", className),
                            content)
    End Function

    <Fact>
    Public Sub CreatesTheCopyProcessorWithItsPreAndPostProcessors()
        Dim source = Definition("SolbeLia.Cad.CopyModelStructureProcessor",
                                New XAttribute("Name", "Copy model"),
                                New XElement(Dm + "PreProcessors", Definition("SolbeLia.Cad.ValidateFilePathsProcessor")),
                                New XElement(Dm + "PostProcessors", New XElement(Definition("SolbeLia.Cad.ApplyTargetDirectoryProcessor")) With {.Name = Dm + "ComponentProcessor"}))

        Dim copy = Assert.IsType(Of CopyModelStructureProcessor)(ComponentProcessorFactory.CreateProcessor(source))

        Assert.Equal("Copy model", copy.Name)
        Assert.IsType(Of ValidateFilePathsProcessor)(Assert.Single(copy.PreProcessors))
        Assert.IsType(Of ApplyTargetDirectoryProcessor)(Assert.Single(copy.PostProcessors))
    End Sub

    ''' <summary>
    ''' A missing assembly is an error; a class the assembly lacks gives no processor.
    ''' </summary>
    <Fact>
    Public Sub MissingAssemblyThrowsAndUnknownClassGivesNothing()
        Dim missing = Definition("SolbeLia.Cad.CopyModelStructureProcessor")
        missing.@AssemblyLocation = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "Processors.dll")

        Assert.Throws(Of FileNotFoundException)(Function() ComponentProcessorFactory.CreateProcessor(missing))
        Assert.Null(ComponentProcessorFactory.CreateProcessor(Definition("SolbeLia.Cad.NoSuchProcessor")))
    End Sub

End Class
