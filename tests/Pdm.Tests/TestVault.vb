Imports System.Threading
Imports SolbeLia.Interfaces.Cad

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A vault of the EPDM stand-in for one test: a view folder in a temporary folder, listed in a views
''' file that $EPDM_VIEWS points at while the test runs. The vault has the user admin/secret (logged in
''' automatically), four variables, a workflow, two serial numbers and a template; a test adds its own
''' files, folders and bills of materials to vault.xml.
''' </summary>
Friend NotInheritable Class TestVault
    Implements IDisposable

    Public Const Name As String = "TestVault"

    Private ReadOnly _folder As String
    Private ReadOnly _previousViews As String

    Public Sub New(ParamArray content As XElement())
        _folder = Path.Combine(Path.GetTempPath(), "pdm-tests-" & Guid.NewGuid().ToString("N"))
        Root = Path.Combine(_folder, "view")
        Directory.CreateDirectory(Path.Combine(Root, ".epdm"))
        Dim viewsFile = Path.Combine(_folder, "views.xml")
        Call New XElement("Views", New XElement("View", New XAttribute("vaultName", Name), New XAttribute("vaultId", "{V-1}"),
                                                New XAttribute("viewId", "{W-1}"), New XAttribute("path", Root))).Save(viewsFile)
        Call New XElement("Vault", New XAttribute("nextId", 100),
            <User id="2" name="admin" password="secret" fullName="Ann Admin" initials="AA" autoLogin="true"/>,
            <Variable id="10" name="Description"/>,
            <Variable id="11" name="Number"/>,
            <Variable id="12" name="Project"/>,
            <Variable id="13" name="Material"/>,
            <Workflow id="20" name="Default"><State id="21" name="Work in progress"/><State id="22" name="Released"/></Workflow>,
            <SerialNumber name="Parts" next="42" format="PN-{0:00000}"/>,
            <SerialNumber name="Plain" next="7" format="{0}"/>,
            <Template id="30" name="New project" menu="New project"><Folder path="CAD/Parts"/><FolderVariable name="Project" value="P-1"/></Template>,
            <Folder id="1" path=""/>,
            content).Save(Path.Combine(Root, ".epdm", "vault.xml"))
        _previousViews = Environment.GetEnvironmentVariable("EPDM_VIEWS")
        Environment.SetEnvironmentVariable("EPDM_VIEWS", viewsFile)
    End Sub

    ''' <summary>The view folder, the vault's root.</summary>
    Public ReadOnly Property Root As String

    ''' <summary>A file outside the vault with the given text, to be added to it.</summary>
    Public Function WriteSource(fileName As String, text As String) As String
        Dim sourcePath = Path.Combine(_folder, "source", fileName)
        Directory.CreateDirectory(Path.GetDirectoryName(sourcePath))
        IO.File.WriteAllText(sourcePath, text)
        Return sourcePath
    End Function

    ''' <summary>A file element of vault.xml in the root folder, checked out to admin, with card values "name=value" for "@".</summary>
    Public Shared Function FileElement(id As Integer, fileName As String, ParamArray values As String()) As XElement
        Return New XElement("File", New XAttribute("id", id), New XAttribute("name", fileName), New XAttribute("folder", 1), New XAttribute("state", 21),
                            New XAttribute("lockedBy", 2), New XAttribute("lockedOn", Environment.MachineName),
                            values.Select(Function(v) <Var name=<%= v.Split("="c)(0) %> config="@" value=<%= v.Split("="c)(1) %>/>))
    End Function

    ''' <summary>Runs a command implementation as a session does.</summary>
    Public Shared Sub Execute(implementation As CommandImplementation)
        Using implementation
            implementation.Execute(CancellationToken.None)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("EPDM_VIEWS", _previousViews)
        For Each f In Directory.GetFiles(_folder, "*", SearchOption.AllDirectories)
            IO.File.SetAttributes(f, FileAttributes.Normal)
        Next
        Directory.Delete(_folder, True)
    End Sub
End Class
