Imports System.IO
Imports SolbeLia.Data
Imports SolbeLia.Data.DataSource
Imports SolbeLia.Library.Xml
Imports SolbeLia.NumberGenerator
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.ProfileEditor
Imports SolbeLia.Scripting
Imports SolbeLia.SolidWorks.Services
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports Xunit
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
Imports <xmlns:data="http://www.solbelia.com/Schemas/Data.1.1.0.xsd">
Imports <xmlns:xn="http://www.solbelia.com/Schemas/ObveVik/XmlNumberGenerator.1.0.0.xsd">

''' <summary>
''' The older Profile Editor (010/047, program 075). Its editor and controllers are DependencyObjects with
''' FrameworkPropertyMetadata and RoutedCommands (PresentationFramework/PresentationCore), which Mono lacks:
''' each test runs the job's path up to that point with the calls the editor makes, from a copy of Data/.
''' </summary>
Public Class ProfileEditorClassicTests
    Implements IDisposable

    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "pec-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Dim data = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")
        For Each file In Directory.GetFiles(data, "*", SearchOption.AllDirectories)
            Dim target = Path.Combine(_folder, file.Substring(data.Length + 1))
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            IO.File.Copy(file, target)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_folder, True)
    End Sub

    ''' <summary>As ProfileEditor.OpenProfile: a new Profile loads the file named on the command line.</summary>
    Private Function OpenProfile(ByRef conversion As ConversionResult) As Profile
        Dim profile As New Profile
        conversion = profile.Load(Path.Combine(_folder, "Classic.cwpx"))
        Return profile
    End Function

    ''' <summary>
    ''' Job 1: a 5.10.0 profile opens converted (so the editor saves it under a new name); a command builds
    ''' the element it drops inside its parent from the factory; a deletion is undone through the undo
    ''' manager the editor keeps on the document root; saving writes a file that opens unconverted.
    ''' </summary>
    <Fact>
    Public Sub OpenEditUndoAndSaveAProfile()
        Dim conversion As ConversionResult = Nothing
        Dim profile = OpenProfile(conversion)
        Assert.True(conversion.ConversionLevel > ConversionLevel.None)
        Assert.Equal("6.0.0", conversion.CurrentVersion.ToString())
        Assert.True(profile.HasChanges)

        Dim command As New CreateXmlElementCommand With {.Key = "DataTable", .ParentKey = "DataSet"}
        Assert.Equal(XName.Get("DataSet", "http://www.solbelia.com/Schemas/Data.1.1.0.xsd"), command.ParentElement.Name)
        Assert.Same(command.ParentElement, command.Element.Parent)
        Assert.Null(ProfileElementFactory.CreateProfileElement("ContentRow").Attribute("Id"))

        Dim undo As New UndoRedoManager(profile.Document.Root)
        Dim textBox = profile.DocumentElement...<cw:TextBox>.Single()
        textBox.Parent.Remove()
        Assert.Empty(profile.DocumentElement...<cw:TextBox>)
        undo.Undo()
        Assert.Single(profile.DocumentElement...<cw:TextBox>)

        profile.SaveAs(Path.Combine(_folder, "Classic.6.0.0.cwpx"))
        Assert.False(profile.HasChanges)
        Dim reopened As New Profile
        Assert.Equal(ConversionLevel.None, reopened.Load(profile.FullPath).ConversionLevel)
    End Sub

    ''' <summary>
    ''' The editor's catch path: a document that is no profile raises UnknownDocumentException.
    ''' </summary>
    <Fact>
    Public Sub AFileThatIsNoProfileIsRefused()
        Dim file = Path.Combine(_folder, "Other.xml")
        IO.File.WriteAllText(file, "<Other/>")
        Assert.Throws(Of UnknownDocumentException)(Function() New Profile().Load(file))
    End Sub

    ''' <summary>
    ''' Job 3, as 075's start asks the CAD system: property names from properties.txt in the folder the
    ''' preference names, sorted; other features and a folder without the file give none.
    ''' </summary>
    <Fact>
    Public Sub PropertyNamesAndMaterialPathsComeFromTheCadSystem()
        Dim sw As New SldWorks()
        sw.SetUserPreferenceStringValue(swUserPreferenceStringValue_e.swFileLocationsCustomPropertyFiles, Path.Combine(_folder, "Cad"))
        Dim names = New ParameterNameService(sw)

        Assert.Equal({"Description", "Material", "Weight"}, names.GetValidParameterNames("CustomProperties"))
        Assert.Empty(names.GetValidParameterNames("Configurations"))
        Assert.NotNull(New MaterialDatabaseService(sw).GetMaterialDatabasePaths())

        sw.SetUserPreferenceStringValue(swUserPreferenceStringValue_e.swFileLocationsCustomPropertyFiles, Path.Combine(_folder, "none"))
        Assert.Empty(names.GetValidParameterNames("CustomProperties"))
    End Sub

    ''' <summary>
    ''' Job 4, as ProfileEditor.UpdateDataSet: the profile's data sets and sources parsed from its XML, the
    ''' text file found beside the profile, the set updated and its rows written back into the profile.
    ''' </summary>
    <Fact>
    Public Sub DataSetIsRefreshedFromItsSource()
        Dim profile = OpenProfile(Nothing)
        Dim dataSetElement = profile.DataSets.<data:DataSet>.Single()

        Dim dataSets = DataSetDictionary.Parse(profile.DataSets)
        Dim dataSources = DataSourceDictionary.Create(profile.DataSources, dataSets, profile.DirectoryName, New String() {})
        Dim dataSet = dataSets(dataSetElement.@Id)
        dataSet.Update(True)
        dataSetElement.Elements.Remove()
        dataSetElement.Add(dataSet.ToXml().Elements.ToArray())

        Assert.Same(dataSet, dataSources.Values.Single().DataSet)
        Assert.Equal(2, dataSetElement...<data:Row>.Count())
        Assert.Equal("Catalog", dataSetElement.@Id)
    End Sub

    ''' <summary>
    ''' Job 5, as ScriptCompiler.CompileScript: the profile's script, its code file relative to the profile's
    ''' folder, compiles and lists its methods; a broken file gives its compile errors.
    ''' </summary>
    <Fact>
    Public Sub ProfileScriptCompilesOrShowsItsErrors()
        Dim profile = OpenProfile(Nothing)

        Dim host = DirectCast(ScriptHostFactory.CreateScriptHost(profile.Script, profile.DirectoryName), ScriptHost)
        Assert.True(host.Compile())
        Dim method = host.Methods.Cast(Of SolbeLia.Interfaces.Scripting.Method)().Single(Function(m) m.Name = "PartNumber")
        Assert.Equal({"prefix", "index"}, method.Parameters.Cast(Of SolbeLia.Interfaces.Scripting.Parameter)().Select(Function(p) p.Name))

        IO.File.WriteAllText(Path.Combine(_folder, "Script.cs"), "public class Script { public string Broken( }")
        Dim broken = DirectCast(ScriptHostFactory.CreateScriptHost(profile.Script, profile.DirectoryName), ScriptHost)
        Assert.False(broken.Compile())
        Assert.NotEmpty(broken.CompileErrors)
    End Sub

    ''' <summary>
    ''' Job 6, as XmlNumberGeneratorController: a new counter file (an empty NumberSeries), the counter the
    ''' editor adds, saved; testing the generator gives its next number and counts on in the file. Once the
    ''' counter is removed, testing fails (the controller shows the error).
    ''' </summary>
    <Fact>
    Public Sub XmlCounterFileIsKeptAndTested()
        Dim source = <cw:XmlNumberGenerator Id="Drawings" FileName="Numbers.xml" CounterRef="New Counter"/>
        Dim generator = DirectCast(NumberGeneratorFactory.CreateGenerator(source, _folder), XmlNumberGenerator)
        Dim root = <xn:NumberSeries/>
        root.Add(<xn:Counter Id="New Counter" CurrentValue="10000" Increment="1" LowerBound="10000" UpperBound="" FormatString="{0:00000}"/>)
        Call New XDocument(root).Save(generator.ActualFileName)

        Assert.Equal("10001", generator.GetNextNumber())
        Assert.Equal("10001", XDocument.Load(generator.ActualFileName).Root.<xn:Counter>.Single().@CurrentValue)

        root.Elements.Remove()
        Call New XDocument(root).Save(generator.ActualFileName)
        Assert.ThrowsAny(Of Exception)(Function() generator.GetNextNumber())
    End Sub

    ''' <summary>
    ''' Job 7, as NumberGeneratorController: with no SQL Server to answer, the database is not found, and
    ''' creating it or connecting fails (the controller shows the error and clears its state).
    ''' </summary>
    <Fact>
    Public Sub SqlNumberSeriesFailWithoutAServer()
        Dim source = ProfileElementFactory.CreateProfileElement("SqlNumberGenerator")
        source.@ConnectionString = "Data Source=127.0.0.1,1;Initial Catalog=ObveVik;User ID=sa;Password=none;Connect Timeout=2"
        source.@CounterName = "Sample"
        Dim generator = DirectCast(NumberGeneratorFactory.CreateGenerator(source, Nothing), SqlNumberGenerator)

        Assert.False(generator.DatabaseExists)
        Assert.ThrowsAny(Of Exception)(Sub() generator.CreateDatabase())
        Assert.ThrowsAny(Of Exception)(Sub() generator.OpenConnection())
    End Sub

End Class
