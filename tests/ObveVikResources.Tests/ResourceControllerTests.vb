Imports System.Windows
Imports System.Windows.Input
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces
Imports SolbeLia.Interfaces.Scripting
Imports SolbeLia.ObveVik.Controllers
Imports SolbeLia.ObveVik.Resources
Imports SolbeLia.Scripting
Imports Xunit

''' <summary>
''' Job 7: the resource controller's commands, begun behind the licence check (the stand-ins refuse
''' it, see ResourceContainerTests) on a container that holds what the add-in puts in it.
''' </summary>
Public Class ResourceControllerTests

    Private Const Script As String =
        "public class Script : SolbeLia.Scripting.ScriptBase {" & vbLf &
        "  public Script(SolbeLia.Interfaces.Scripting.ObjectReferenceCollection r) : base(r) {}" & vbLf &
        "  public object Properties_OK() { return ""Material is missing.""; }" & vbLf &
        "}"

    Private Shared Function CreateContainer() As AddInContainer
        Dim ns As XNamespace = "http://www.solbelia.com/Schemas/Scripting/ScriptHost.1.1.0.xsd"
        Dim scriptHost As New XElement(ns + "ScriptHost",
                                       New XAttribute("Language", "C#"),
                                       New XElement(ns + "AssemblyReferences",
                                                    New XElement(ns + "AssemblyReference",
                                                                 New XAttribute("AssemblyName", GetType(ObjectReferenceCollection).Assembly.FullName))),
                                       New XElement(ns + "Code", Script))
        Dim profile As New ProfileDefinitions With {
            .ParameterDefinitions = <ParameterDefinitions/>,
            .Script = scriptHost}
        Dim container As New AddInContainer(profile)
        container.Items.Add("ScriptHost", ScriptHostFactory.CreateScriptHost(scriptHost, Nothing))
        container.Items.Add("Documents", New DocumentCollection())
        container.Items.Add("ActiveDocumentService", New NoActiveDocument())
        Return container
    End Function

    <Fact>
    Public Sub ModeProfileAndMacroCommandsReachTheContainer()
        Dim container = CreateContainer()
        Dim controller As New ModeController(container)
        controller.Activate()
        Dim macro As String = IO.Path.GetTempFileName()
        Try
            container.SelectedMacroFile = macro

            For Each command As ICommand In controller.ProfileCommands
                command.Execute(Nothing)
            Next
            CType(New ResourceController.CopyModeCommand(controller), ICommand).Execute(Nothing)
            CType(controller.MacroCommands.OfType(Of ResourceController.RunSelectedMacroCommand)().Single(), ICommand).Execute(Nothing)

            Assert.Equal(New String() {"BrowseProfile", "ReloadProfile", "EditProfile", "SetApplicationMode SolbeLia.ObveVik.CopyMode", "RunMacro " & macro}, container.Calls.ToArray())
        Finally
            IO.File.Delete(macro)
        End Try
    End Sub

    ''' <summary>
    ''' A macro file that is gone is not run; with no document open, Save As asks for no file name.
    ''' </summary>
    <Fact>
    Public Sub MissingMacroAndNoOpenDocumentRunNothing()
        Dim container = CreateContainer()
        Dim controller As New ModeController(container)
        controller.Activate()
        container.SelectedMacroFile = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".swp")

        CType(controller.MacroCommands.OfType(Of ResourceController.RunSelectedMacroCommand)().Single(), ICommand).Execute(Nothing)
        CType(controller.DocumentCommands.OfType(Of ResourceController.SaveDocumentAsCommand)().Single(), ICommand).Execute(Nothing)

        Assert.Empty(container.Calls)
    End Sub

    ''' <summary>
    ''' The profile script's Properties_OK answers with a message: the changes are not committed.
    ''' </summary>
    <Fact>
    Public Sub ApplyIsVetoedByTheProfileScript()
        Dim container = CreateContainer()
        Dim controller As New ModeController(container)
        controller.Activate()
        Dim apply As New ModeController.Apply(controller)

        CType(apply, ICommand).Execute(Nothing)

        Assert.Equal(False, apply.Committed)
    End Sub

End Class

''' <summary>
''' The add-in's container: the profile it has loaded, and the calls the commands make on it.
''' </summary>
Public Class AddInContainer
    Inherits ResourceContainer

    Public ReadOnly Calls As New List(Of String)
    Public ReadOnly Items As New ResourceDictionary()

    Public Sub New(profile As ProfileDefinitions)
        SetValue(ResourcesProperty, Items)
        SetValue(ProfileProperty, profile)
    End Sub

    Public Overrides Sub BrowseProfile()
        Calls.Add("BrowseProfile")
    End Sub

    Public Overrides Sub ReloadProfile()
        Calls.Add("ReloadProfile")
    End Sub

    Public Overrides Sub EditProfile()
        Calls.Add("EditProfile")
    End Sub

    Public Overrides Sub SetApplicationMode(modeKey As String)
        Calls.Add("SetApplicationMode " & modeKey)
    End Sub

    Public Overrides Sub RunMacro(filePath As String, moduleName As String, methodName As String)
        Calls.Add("RunMacro " & filePath)
    End Sub
End Class

Public Class ProfileDefinitions
    Public Property ParameterDefinitions As XElement
    Public Property Script As XElement
End Class

''' <summary>
''' A mode's controller, activated as its mode does (Mono's WindowsBase raises no property change for IsActivated).
''' </summary>
Public Class ModeController
    Inherits ResourceController

    Public Sub New(container As ResourceContainer)
        MyBase.New(container, "SolbeLia.ObveVik.TraditionalEditPropertiesMode")
    End Sub

    Public Shadows Sub Activate()
        MyBase.Activate()
    End Sub

    Public Class Apply
        Inherits ResourceController.ApplyCommand

        Public Committed As Boolean?

        Public Sub New(controller As ResourceController)
            MyBase.New(controller)
        End Sub

        Protected Overrides Sub OnExecuted(changesCommitted As Boolean)
            Committed = changesCommitted
        End Sub
    End Class
End Class

Public Class NoActiveDocument
    Implements IActiveDocumentService

    Public Event ActiveDocumentChanged As EventHandler Implements IActiveDocumentService.ActiveDocumentChanged
    Public Property RaiseEvents As Boolean Implements IActiveDocumentService.RaiseEvents

    Public ReadOnly Property ActiveDocumentName As String Implements IActiveDocumentService.ActiveDocumentName
        Get
            Return String.Empty
        End Get
    End Property

    Public Sub ActivateDocument(documentName As String) Implements IActiveDocumentService.ActivateDocument
    End Sub

    Public Sub ForceActiveDocumentChanged() Implements IActiveDocumentService.ForceActiveDocumentChanged
    End Sub
End Class
