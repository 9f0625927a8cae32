Imports System.IO
Imports System.Threading
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.SolidWorks.CadSession
Imports SolidWorks.Interop.sldworks
Imports Xunit

Public Class StructureTests

    Private Class TraceLogger
        Implements ILogger
        Public Sub LogInformation(message As String, ParamArray args() As Object) Implements ILogger.LogInformation
        End Sub
        Public Sub LogWarning(message As String, ParamArray args() As Object) Implements ILogger.LogWarning
        End Sub
        Public Sub LogVerbose(message As String, ParamArray args() As Object) Implements ILogger.LogVerbose
        End Sub
        Public Sub LogError(message As String, ParamArray args() As Object) Implements ILogger.LogError
            Console.WriteLine(message, args)
        End Sub
    End Class

    ' Read an assembly's structure: its components with their properties and BOM quantities, and the
    ' cut-list items of a weldment part.
    <Fact>
    Public Sub ReadReferencesQuantitiesAndCutLists()
        Dim folder = Path.Combine(Path.GetTempPath(), "cad-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim bolt = Path.Combine(folder, "Bolt.SLDPRT")
        Dim frame = Path.Combine(folder, "Frame.SLDPRT")
        Dim assembly = Path.Combine(folder, "Rack.SLDASM")
        File.WriteAllText(bolt, <StandInDocument type="1">
                                    <Property name="Description" type="30" value="M8 bolt"/>
                                    <Property name="UNIT_OF_MEASURE" type="30" value="Length"/>
                                    <Property name="Length" type="30" value="40"/>
                                </StandInDocument>.ToString())
        File.WriteAllText(frame, <StandInDocument type="1">
                                     <Property name="Description" type="30" value="Frame"/>
                                     <Feature name="Weldment" type="WeldmentFeature"/>
                                     <Feature name="Solid Bodies" type="SolidBodyFolder">
                                         <Feature name="Tube 40x40" type="CutListFolder">
                                             <Property name="CutListType" type="30" value="Weldment"/>
                                             <Property name="LENGTH" type="30" value="600"/>
                                             <Feature name="Tube 40x40(1)" type="Body"/>
                                         </Feature>
                                     </Feature>
                                 </StandInDocument>.ToString())
        File.WriteAllText(assembly, <StandInDocument type="2">
                                        <Component path=<%= bolt %> name="Bolt-1"/>
                                        <Component path=<%= bolt %> name="Bolt-2"/>
                                        <Component path=<%= frame %> name="Frame-1"/>
                                    </StandInDocument>.ToString())
        Dim service As New SolbeLia.Cad.DocumentContextService()
        Dim session As New DocumentContext(New SldWorks(), service)
        service.AddContext(session)

        Dim document = session.OpenDocument(assembly).Read(CancellationToken.None)
        Dim iterator = document.ActiveConfiguration.CreateReferenceIterator()
        Dim result = iterator.Read(CancellationToken.None, New TraceLogger(), {"Description@CustomProperties"}, Function(v) v,
                                   PartConfigurationGrouping.GroupByDocumentName, False, False)

        Assert.Empty(result.Exceptions)
        Dim components = result.RootReference.Children.ToList()
        Assert.Equal({"Bolt-1", "Bolt-2", "Frame-1"}, components.Select(Function(c) c.Name))
        Assert.Equal("M8 bolt", components(0).Variables("Description@CustomProperties"))
        Assert.Equal(40.0, components(1).BomQuantity)
        Dim cutList = components(2).Children.Single()
        Assert.Equal("600", cutList.Variables("LENGTH@CustomProperties"))
        Assert.True(cutList.ClassificationBitmask.HasFlag(ClassificationBitmask.WeldmentCutListItem))
    End Sub

End Class
