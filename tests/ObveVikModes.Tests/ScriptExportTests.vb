Imports System.IO
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Settings
Imports Xunit
Imports <xmlns:dm="http://www.solbelia.com/Schemas/Cad/DocumentManager.1.2.0.xsd">
Imports <xmlns:set="http://www.solbelia.com/Schemas/Settings.1.1.0.xsd">

''' <summary>
''' An export script run over an offline assembly as a profile's processor command runs it (030
''' RunComponentProcessorCommand): the processor made by the factory from its definition, executed on the assembly's
''' root component with the application settings, where the script's last export path is kept, in the container.
''' </summary>
<Collection("ServiceLocator")>
Public Class ScriptExportTests

    Private Const Script As String = "
public class Script : SolbeLia.Scripting.ScriptBase {
  public Script(SolbeLia.Interfaces.Scripting.ObjectReferenceCollection r) : base(r) {}
  string _path;
  public object StartTraverseNotify(object path, object root) { _path = (string)path; return _path; }
  public object ValidateComponent(object component) { return true; }
  public object SubAssemblyFinished(System.Collections.ArrayList children, object component) { return true; }
  public object MainAssemblyFinished(System.Collections.ArrayList children, object root) {
    var lines = new System.Collections.Generic.List<string> { CustomExport.Format(root, ""{0}"") };
    foreach (object child in children) lines.Add(CustomExport.Format(child, ""  {0}""));
    System.IO.File.WriteAllLines(_path, lines.ToArray());
    return true;
  }
  public void FinishTraverseNotify(object status) {}
}"

    <Fact>
    Public Sub ExportScript_CompilesAndWritesTheComponentList()
        Using files As New ModelFiles()
            Dim scriptFile = Path.Combine(files.Folder, "List.cs")
            File.WriteAllText(scriptFile, Script)
            Dim listFile = Path.Combine(files.Folder, "list.txt")
            Dim services As New SolbeLia.Interfaces.ServiceContainer()
            services.AddService(GetType(IDocumentContextService), files.Service)
            Dim documents As New DocumentCollection With {.Services = services}
            Dim document = documents(files.WriteAssembly())
            Dim root As New RootComponent(document, CType(document.ActiveConfiguration, Configuration))
            Dim settings As New SettingResource()
            settings.Sections("Export").Sections("List").Settings("PreviousExportPath").Value = listFile
            Dim container As New SolbeLia.ObveVik.Resources.ResourceContainer()
            ' The container's dictionary is WPF's ResourceDictionary, which this project can't name (its default is one for all containers).
            Dim resources As Object = GetType(SolbeLia.ObveVik.Resources.ResourceContainer).GetProperty("Resources").GetValue(container)
            resources("ApplicationSettings") = settings
            Dim processor = ComponentProcessorFactory.CreateProcessor(
                <dm:ComponentProcessorDefinition AssemblyLocation=<%= GetType(ComponentProcessor).Assembly.Location %> ClassName="SolbeLia.Cad.ScriptHostExportProcessor">
                    <set:SettingResource><set:Sections><set:Section Name="General"><set:Settings>
                        <set:Setting Name="ExportScriptPath"><%= scriptFile %></set:Setting>
                    </set:Settings></set:Section></set:Sections></set:SettingResource>
                </dm:ComponentProcessorDefinition>)

            processor.Execute(DirectCast(container, SolbeLia.Interfaces.IResourceContainer), root)

            Assert.Equal({"main.sldasm (Default)", "  frame.sldprt (Default)", "  cover.sldprt (Default)"}, File.ReadAllLines(listFile))
        End Using
    End Sub

End Class
