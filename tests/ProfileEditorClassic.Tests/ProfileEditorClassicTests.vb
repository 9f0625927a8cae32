Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows
Imports System.Windows.Input
Imports SolbeLia.NumberGenerator
Imports SolbeLia.ObveVik.ProfileEditor
Imports SolbeLia.SolidWorks.Services
Imports SolbeLia.Wpf
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports Xunit
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
Imports <xmlns:old="http://www.solbelia.com/Schemas/ObveVik/Profile.5.10.0.xsd">
Imports <xmlns:data="http://www.solbelia.com/Schemas/Data.1.1.0.xsd">
Imports <xmlns:xn="http://www.solbelia.com/Schemas/ObveVik/XmlNumberGenerator.1.0.0.xsd">

''' <summary>
''' The older Profile Editor (010/047, program 075): its editor and controllers run over a copy of Data/, their
''' commands executed as the window's command bindings execute them. Under Mono (WPF stand-ins) no binding or
''' property-change callback runs by itself: where the editor rests on one, the test raises it (Changed).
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

    ''' <summary>
    ''' As a command binding does: the command runs only where the sink allows it. Gives the number of message boxes
    ''' it showed (see CloseMessageBoxes).
    ''' </summary>
    Private Shared Function Execute(sink As CommandSink, command As ICommand, Optional parameter As Object = Nothing) As Integer
        Assert.True(sink.CanExecuteCommand(command, parameter, False))
        Return CloseMessageBoxes(Sub() sink.ExecuteCommand(command, parameter, False))
    End Function

    ''' <summary>WPF's property system after a change: the object's OnPropertyChanged, which Mono's WindowsBase never calls.</summary>
    Private Shared Sub Changed(target As DependencyObject, dp As DependencyProperty)
        GetType(DependencyObject).GetMethod("OnPropertyChanged", BindingFlags.Instance Or BindingFlags.NonPublic).
            Invoke(target, {New DependencyPropertyChangedEventArgs(dp, Nothing, target.GetValue(dp))})
    End Sub

    ''' <summary>
    ''' The user's part at the message boxes an action shows (Visual Basic's MsgBox, a Windows Forms box): each is
    ''' closed as it appears. Gives how many there were.
    ''' </summary>
    Private Shared Function CloseMessageBoxes(action As Action) As Integer
        Dim closed As New HashSet(Of Forms.Form)
        Using finished As New ManualResetEvent(False)
            Dim closer As New Thread(Sub()
                                         While Not finished.WaitOne(50)
                                             For Each box In Forms.Application.OpenForms.Cast(Of Forms.Form)().ToArray()
                                                 If closed.Add(box) Then box.Invoke(New Action(AddressOf box.Close))
                                             Next
                                         End While
                                     End Sub) With {.IsBackground = True}
            closer.Start()
            Try
                action()
            Finally
                finished.Set()
                closer.Join()
            End Try
        End Using
        Return closed.Count
    End Function

    ''' <summary>As 075's main window on start: a new editor opens the profile named on the command line.</summary>
    Private Function OpenEditor() As ProfileEditor
        Dim editor As New ProfileEditor()
        Assert.Equal(1, CloseMessageBoxes(Sub() editor.OpenProfile(Path.Combine(_folder, "Classic.cwpx"))))
        Return editor
    End Function

    ''' <summary>
    ''' Job 1: a 5.10.0 profile opens converted, under a new file name (after a message); deleting the text box
    ''' takes its content row along, and undo brings it back; the factory's text box row dropped on the user
    ''' interface lands in it; save writes the new file, reload reads it back, and a new profile starts beside it.
    ''' </summary>
    <Fact>
    Public Sub ProfileIsOpenedEditedSavedReloadedAndRenewedThroughTheEditorsCommands()
        Dim editor = OpenEditor()
        Dim profile = editor.Profile
        Assert.Equal("Classic.6.0.0.cwpx", profile.FileName)
        Dim ui = profile.DocumentElement.<cw:UserInterface>.Single()

        editor.SelectedItem = ui...<cw:TextBox>.Single()
        Execute(editor, EditorCommands.DeleteSelectedItem)
        Assert.Empty(ui.Elements)
        Execute(editor, EditorCommands.Undo)
        Assert.Single(ui.<cw:ContentRow>)

        editor.DoDrop(ui, New CreateXmlElementCommand With {.Key = "TextBox"}, DragDropEffects.Copy Or DragDropEffects.Move, DragDropKeyStates.None)
        Assert.Single(ui.Elements.Skip(1)...<old:TextBox>)

        Assert.Equal(0, Execute(editor, EditorCommands.SaveProfile))
        Assert.False(profile.HasChanges)
        Assert.True(IO.File.Exists(Path.Combine(_folder, "Classic.6.0.0.cwpx")))

        Assert.Equal(0, Execute(editor, EditorCommands.Reload))
        Assert.NotSame(profile, editor.Profile)
        Assert.False(editor.Profile.HasChanges)
        Assert.Equal(2, editor.Profile.DocumentElement.<cw:UserInterface>.Elements.Count())

        Assert.Equal(0, Execute(editor, EditorCommands.CreateNewProfile))
        Assert.Matches("^Profile\d+\.xml$", editor.Profile.FileName)
        Assert.Equal(_folder, editor.Profile.DirectoryName.TrimEnd(Path.DirectorySeparatorChar))
    End Sub

    ''' <summary>
    ''' A new user's first start (an empty application data folder): the editor copies its string table from beside
    ''' the program, where 075 ships it, into the user's folder and reads it.
    ''' </summary>
    <Fact>
    Public Sub NewUsersFirstStartCopiesTheStringTable()
        Dim appData = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")
        Dim newUser = Directory.CreateDirectory(Path.Combine(_folder, "new user")).FullName
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", newUser)
        Try
            Dim editor As New ProfileEditor()

            Dim copied = Assert.Single(Directory.GetFiles(newUser, "ProfileEditor.xml", SearchOption.AllDirectories))
            Assert.Equal(IO.File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Resources", "ProfileEditor.xml")), IO.File.ReadAllText(copied))
            Assert.NotNull(editor.Strings)
        Finally
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", appData)
        End Try
    End Sub

    ''' <summary>
    ''' The drag-and-drop and delete rules: no element drops into itself or below itself; the root's children are
    ''' neither dragged nor deleted.
    ''' </summary>
    <Fact>
    Public Sub ElementsDropNotIntoThemselvesAndTheRootsChildrenStay()
        Dim editor = OpenEditor()
        Dim ui = editor.Profile.DocumentElement.<cw:UserInterface>.Single()
        Dim textBox = ui...<cw:TextBox>.Single()

        Assert.Equal(DragDropEffects.None, editor.CanDrop(textBox, ui, DragDropEffects.Move, DragDropKeyStates.None))
        Assert.Equal(DragDropEffects.None, editor.CanDrag(ui))
        Assert.NotEqual(DragDropEffects.None, editor.CanDrag(textBox))

        editor.SelectedItem = ui
        Execute(editor, EditorCommands.DeleteSelectedItem)
        Assert.Same(editor.Profile.Document.Root, ui.Parent)
    End Sub

    ''' <summary>
    ''' The delete command with the profile's root selected (the tree's top node) leaves the root in place.
    ''' </summary>
    <Fact>
    Public Sub DeletingWithTheRootSelectedLeavesTheRoot()
        Dim editor = OpenEditor()
        Dim root = editor.Profile.Document.Root

        editor.SelectedItem = root
        Execute(editor, EditorCommands.DeleteSelectedItem)
        Assert.Same(root, editor.Profile.Document.Root)
        Assert.Single(root.<cw:UserInterface>)
    End Sub

    ''' <summary>
    ''' The editor's catch path: a document that is no profile is refused with a message, and an empty new profile
    ''' takes its place.
    ''' </summary>
    <Fact>
    Public Sub AFileThatIsNoProfileLeavesANewProfile()
        Dim editor As New ProfileEditor()
        Dim file = Path.Combine(_folder, "Other.xml")
        IO.File.WriteAllText(file, "<Other/>")
        Assert.Equal(1, CloseMessageBoxes(Sub() editor.OpenProfile(file)))
        Assert.Matches("^Profile\d+\.xml$", editor.Profile.FileName)
        Assert.False(IO.File.Exists(editor.Profile.FullPath))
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
    ''' Job 4: the editor's update command refreshes a data set by its Id from the text file beside the profile and
    ''' writes its rows back; a data set that no source fills can't be updated.
    ''' </summary>
    <Fact>
    Public Sub DataSetIsRefreshedFromItsSource()
        Dim editor = OpenEditor()

        Execute(editor, EditorCommands.UpdateDataSetData, "Catalog")
        Dim dataSet = editor.Profile.DataSets.<data:DataSet>.Single()
        Assert.Equal("Catalog", dataSet.@Id)
        Assert.Equal(2, dataSet...<data:Row>.Count())
        Assert.False(editor.CanExecuteCommand(EditorCommands.UpdateDataSetData, "Other", False))
    End Sub

    ''' <summary>
    ''' Job 5: the editor's compile command compiles the profile's script (its code file relative to the profile's
    ''' folder) and lists its methods and their parameters for the script panels; a broken file gives its errors.
    ''' </summary>
    <Fact>
    Public Sub ProfileScriptCompilesOrShowsItsErrors()
        Dim editor = OpenEditor()
        Changed(editor, ProfileEditor.ProfileProperty)
        Dim compiler = editor.ScriptCompiler

        Execute(editor, EditorCommands.CompileScript)
        Assert.Empty(compiler.CompileErrors)
        Assert.Contains("PartNumber", compiler.GetAvailableMethodNames())
        Assert.Equal({"prefix", "index"}, compiler.GetValidParametersFor("PartNumber"))

        IO.File.WriteAllText(Path.Combine(_folder, "Script.cs"), "public class Script { public string Broken( }")
        Execute(editor, EditorCommands.CompileScript)
        Assert.NotEmpty(compiler.CompileErrors)
        Assert.Empty(compiler.GetAvailableMethodNames())
    End Sub

    ''' <summary>
    ''' Job 6, below XmlNumberGeneratorController, whose every file action starts by clearing its state with
    ''' SetValue(..., Nothing), which Mono's WindowsBase refuses: the generator it makes from its source element
    ''' on a new counter file (an empty NumberSeries) with the counter it adds gives the next number and counts on in
    ''' the file; once the counter is removed, testing fails.
    ''' </summary>
    <Fact>
    Public Sub XmlCounterFileIsKeptAndTested()
        Dim source = <cw:XmlNumberGenerator Id="Drawings" FileName="Numbers.xml" CounterRef="New Counter"/>
        Dim generator = DirectCast(NumberGeneratorFactory.CreateGenerator(source, _folder), XmlNumberGenerator)
        Dim root = XDocument.Load(generator.ActualFileName).Root
        root.Add(<xn:Counter Id="New Counter" CurrentValue="10000" Increment="1" LowerBound="10000" UpperBound="" FormatString="{0:00000}"/>)
        root.Document.Save(generator.ActualFileName)

        Assert.Equal("10001", generator.GetNextNumber())
        Assert.Equal("10001", XDocument.Load(generator.ActualFileName).Root.<xn:Counter>.Single().@CurrentValue)

        root.Elements.Remove()
        root.Document.Save(generator.ActualFileName)
        Assert.ThrowsAny(Of Exception)(Function() generator.GetNextNumber())
    End Sub

    ''' <summary>
    ''' Job 7's error path: the controller makes its generator from the source element; with a connection string and
    ''' no database known, only connecting and creating are offered; with no SQL Server to answer, creating fails
    ''' with a message and changes nothing. (Connecting fails too, but its reset, SetValue(..., Nothing), stops
    ''' under Mono.)
    ''' </summary>
    <Fact>
    Public Sub SqlNumberSeriesFailWithoutAServer()
        Dim source = ProfileElementFactory.CreateProfileElement("SqlNumberGenerator")
        source.@ConnectionString = "Data Source=127.0.0.1,1;Initial Catalog=ObveVik;User ID=sa;Password=none;Connect Timeout=2"
        source.@CounterName = "Sample"
        Dim controller As New NumberGeneratorController With {.SourceElement = source}
        Changed(controller, NumberGeneratorController.SourceElementProperty)

        Assert.True(controller.CanExecuteCommand(NumberGeneratorControllerCommands.OpenConnection, Nothing, False))
        Assert.False(controller.CanExecuteCommand(NumberGeneratorControllerCommands.DeleteDatabase, Nothing, False))
        Assert.Equal(1, Execute(controller, NumberGeneratorControllerCommands.CreateDatabase))
        Assert.False(controller.DatabaseExists)
        Assert.Null(controller.Counters)
    End Sub

End Class
