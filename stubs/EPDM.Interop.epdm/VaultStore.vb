' Stand-in for the SOLIDWORKS PDM Professional (EPDM) interop (EPDM.Interop.epdm): the vault store.
' A vault view is a folder on disk; files and folders of the vault are real files and folders below it.
' The local views are listed in an XML file: the path in the environment variable EPDM_VIEWS, else
' <LocalApplicationData>/EPDM.Interop.epdm/views.xml:
'   <Views><View vaultName="Vault" vaultId="{...}" viewId="{...}" path="/path/to/view"/></Views>
' What the archive server would hold is kept in <view>/.epdm: vault.xml and archive/<file id>/<version>:
'   <Vault nextId="100">
'     <User id="" name="" password="" fullName="" initials="" email="" userData="" autoLogin="false"/>
'     <Variable id="" name=""/>
'     <Workflow id="" name=""><State id="" name=""/><Transition id="" name="" from="" to=""/></Workflow>
'     <SerialNumber name="" next="1" format="{0}"/>
'     <Template id="" name="" menu=""><Folder path="sub/dir"/><FolderVariable name="" value=""/></Template>
'     <Folder id="" path="relative/path"><Var name="" config="" value=""/></Folder>
'     <File id="" name="" folder="" state="" lockedBy="" lockedOn="" lockPath="" localVersion="">
'       <Share folder=""/> <Var .../> <Configuration name=""/>
'       <Version no="" date="" comment="" user="" revision=""><Var .../><Configuration name=""/>
'         <Ref file="" folder="" version=""/></Version>
'     </File>
'     <BomLayout id="" name=""><Column id="" caption="" variable=""/></BomLayout>
'     <Bom id="" name="" file=""><Version no="" date="" comment=""><Column id="" caption="" variable=""/>
'       <Row level="" path=""><Cell column="" value=""/></Row></Version></Bom>
'   </Vault>
' The root folder has id 1 and path "". Every change is written back to vault.xml at once.

Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml.Linq

Namespace EPDM.Interop.epdm

    ''' <summary>Errors the stand-in raises, as HRESULTs; IEdmVault5.GetErrorString names them.</summary>
    Friend Module EdmErrors
        Friend Const NotLoggedIn As Integer = &H80040001
        Friend Const LoginFailed As Integer = &H80040002
        Friend Const UnknownVault As Integer = &H80040003
        Friend Const ObjectNotFound As Integer = &H80040004
        Friend Const AlreadyExists As Integer = &H80040005
        Friend Const FileLocked As Integer = &H80040006
        Friend Const FileNotLocked As Integer = &H80040007
        Friend Const NoVersion As Integer = &H80040008
        Friend Const VariableNotFound As Integer = &H80040009
        Friend Const NotInVault As Integer = &H8004000A

        Friend Function Describe(code As Integer, ByRef name As String) As String
            Select Case code
                Case NotLoggedIn : name = "E_EDM_NOT_LOGGED_IN" : Return "The vault is not logged in."
                Case LoginFailed : name = "E_EDM_LOGIN_FAILED" : Return "The user name or password is wrong."
                Case UnknownVault : name = "E_EDM_VAULT_NOT_FOUND" : Return "No local view of that vault."
                Case ObjectNotFound : name = "E_EDM_OBJECT_NOT_FOUND" : Return "The object does not exist."
                Case AlreadyExists : name = "E_EDM_ALREADY_EXISTS" : Return "An object of that name exists already."
                Case FileLocked : name = "E_EDM_FILE_LOCKED" : Return "The file is checked out."
                Case FileNotLocked : name = "E_EDM_FILE_NOT_LOCKED" : Return "The file is not checked out by this user."
                Case NoVersion : name = "E_EDM_NO_VERSION" : Return "The file has no such version."
                Case VariableNotFound : name = "E_EDM_VARIABLE_NOT_FOUND" : Return "The variable does not exist."
                Case NotInVault : name = "E_EDM_NOT_IN_VAULT" : Return "The path is not in the vault."
            End Select
            name = String.Format(CultureInfo.InvariantCulture, "0x{0:X8}", code)
            Return "Unknown error."
        End Function

        Friend Function Fail(code As Integer, detail As String) As COMException
            Dim name As String = Nothing
            Return New COMException(Describe(code, name) & " " & detail, code)
        End Function
    End Module

    Friend Module XmlAttributes
        Friend Function XStr(e As XElement, name As String) As String
            Dim a = e.Attribute(name)
            Return If(a Is Nothing, String.Empty, a.Value)
        End Function

        Friend Function XInt(e As XElement, name As String) As Integer
            Dim value As Integer
            Integer.TryParse(XStr(e, name), NumberStyles.Integer, CultureInfo.InvariantCulture, value)
            Return value
        End Function

        Friend Function XBool(e As XElement, name As String) As Boolean
            Dim value As Boolean
            Boolean.TryParse(XStr(e, name), value)
            Return value
        End Function

        Friend Function XDate(e As XElement, name As String) As Date
            Dim value As Date
            Date.TryParse(XStr(e, name), CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind, value)
            Return value
        End Function

        Friend Function DateText(value As Date) As String
            Return value.ToString("o", CultureInfo.InvariantCulture)
        End Function
    End Module

    ''' <summary>One local view, as listed in the views file.</summary>
    Friend Class ViewData
        Public VaultName As String
        Public VaultId As String
        Public ViewId As String
        Public Path As String

        Friend Shared ReadOnly Property ViewsFile As String
            Get
                Dim configured = Environment.GetEnvironmentVariable("EPDM_VIEWS")
                If Not String.IsNullOrEmpty(configured) Then Return configured
                Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "EPDM.Interop.epdm", "views.xml")
            End Get
        End Property

        Friend Shared Function ReadAll() As List(Of ViewData)
            Dim result As New List(Of ViewData)
            If Not File.Exists(ViewsFile) Then Return result
            For Each e In XDocument.Load(ViewsFile).Root.Elements("View")
                result.Add(New ViewData With {.VaultName = XStr(e, "vaultName"), .VaultId = XStr(e, "vaultId"), .ViewId = XStr(e, "viewId"), .Path = XStr(e, "path")})
            Next
            Return result
        End Function

        Friend Shared Function Find(vaultName As String) As ViewData
            Return ReadAll().FirstOrDefault(Function(v) String.Equals(v.VaultName, vaultName, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    Friend Class VarValue
        Public Name As String
        Public Config As String
        Public Value As String
    End Class

    Friend Class UserData
        Public Id As Integer
        Public Name As String
        Public Password As String
        Public FullName As String
        Public Initials As String
        Public Email As String
        Public Data As String
        Public AutoLogin As Boolean
    End Class

    Friend Class VariableData
        Public Id As Integer
        Public Name As String
    End Class

    Friend Class StateData
        Public Id As Integer
        Public Name As String
        Public WorkflowId As Integer
    End Class

    Friend Class TransitionData
        Public Id As Integer
        Public Name As String
        Public WorkflowId As Integer
        Public FromId As Integer
        Public ToId As Integer
    End Class

    Friend Class WorkflowData
        Public Id As Integer
        Public Name As String
        Public ReadOnly States As New List(Of StateData)
        Public ReadOnly Transitions As New List(Of TransitionData)
    End Class

    Friend Class SerialNumberData
        Public Name As String
        Public NextValue As Integer
        Public Format As String
    End Class

    Friend Class TemplateData
        Public Id As Integer
        Public Name As String
        Public Menu As String
        Public ReadOnly Folders As New List(Of String)
        Public ReadOnly FolderVariables As New List(Of VarValue)
    End Class

    Friend Class FolderData
        Public Id As Integer
        Public RelativePath As String
        Public ReadOnly Vars As New List(Of VarValue)
    End Class

    Friend Class RefData
        Public FileId As Integer
        Public FolderId As Integer
        Public Version As Integer
    End Class

    Friend Class VersionData
        Public No As Integer
        Public [Date] As Date
        Public Comment As String
        Public UserId As Integer
        Public Revision As String
        Public ReadOnly Vars As New List(Of VarValue)
        Public ReadOnly Configurations As New List(Of String)
        Public ReadOnly Refs As New List(Of RefData)
    End Class

    Friend Class FileData
        Public Id As Integer
        Public Name As String
        Public ReadOnly FolderIds As New List(Of Integer)
        Public StateId As Integer
        Public LockedBy As Integer
        Public LockedOn As String
        Public LockPath As String
        Public LocalVersion As Integer
        Public ReadOnly Vars As New List(Of VarValue)
        Public ReadOnly Configurations As New List(Of String)
        Public ReadOnly Versions As New List(Of VersionData)

        Public ReadOnly Property CurrentVersion As Integer
            Get
                Return If(Versions.Count = 0, 0, Versions.Max(Function(v) v.No))
            End Get
        End Property

        ''' <summary>Version 0 or a version past the latest means the latest (with the values being edited).</summary>
        Public Function VersionOrNothing(no As Integer) As VersionData
            If no <= 0 OrElse no >= CurrentVersion Then Return Nothing
            Return Versions.FirstOrDefault(Function(v) v.No = no)
        End Function
    End Class

    Friend Class BomColumnData
        Public Id As Integer
        Public Caption As String
        Public VariableId As Integer
    End Class

    Friend Class BomRowData
        Public Level As Integer
        Public Path As String
        Public ReadOnly Cells As New Dictionary(Of Integer, String)
    End Class

    Friend Class BomVersionData
        Public No As Integer
        Public [Date] As Date
        Public Comment As String
        Public ReadOnly Columns As New List(Of BomColumnData)
        Public ReadOnly Rows As New List(Of BomRowData)
    End Class

    Friend Class BomData
        Public Id As Integer
        Public Name As String
        Public FileId As Integer
        Public ReadOnly Versions As New List(Of BomVersionData)
    End Class

    Friend Class BomLayoutData
        Public Id As Integer
        Public Name As String
        Public ReadOnly Columns As New List(Of BomColumnData)
    End Class

    ''' <summary>The vault behind one view; one instance per view folder in a process.</summary>
    Friend Class VaultData
        Private Shared ReadOnly _open As New Dictionary(Of String, VaultData)(StringComparer.OrdinalIgnoreCase)

        Public ReadOnly Root As String
        Public ReadOnly SyncRoot As New Object
        Public NextId As Integer = 100
        Public ReadOnly Users As New List(Of UserData)
        Public ReadOnly Variables As New List(Of VariableData)
        Public ReadOnly Workflows As New List(Of WorkflowData)
        Public ReadOnly SerialNumbers As New List(Of SerialNumberData)
        Public ReadOnly Templates As New List(Of TemplateData)
        Public ReadOnly Folders As New List(Of FolderData)
        Public ReadOnly Files As New List(Of FileData)
        Public ReadOnly BomLayouts As New List(Of BomLayoutData)
        Public ReadOnly Boms As New List(Of BomData)
        Private _loadedStamp As Date

        Private Sub New(root As String)
            Me.Root = IO.Path.GetFullPath(root)
        End Sub

        Public ReadOnly Property StoreFolder As String
            Get
                Return IO.Path.Combine(Root, ".epdm")
            End Get
        End Property

        Public ReadOnly Property StoreFile As String
            Get
                Return IO.Path.Combine(StoreFolder, "vault.xml")
            End Get
        End Property

        Public Function ArchivePath(fileId As Integer, version As Integer) As String
            Return IO.Path.Combine(StoreFolder, "archive", fileId.ToString(CultureInfo.InvariantCulture), version.ToString(CultureInfo.InvariantCulture))
        End Function

        ''' <summary>The vault of a view folder, read again when vault.xml changed on disk since it was last read or written.</summary>
        Public Shared Function Open(root As String) As VaultData
            SyncLock _open
                Dim key = IO.Path.GetFullPath(root)
                Dim data As VaultData = Nothing
                If Not _open.TryGetValue(key, data) Then
                    data = New VaultData(key)
                    _open.Add(key, data)
                End If
                data.Refresh()
                Return data
            End SyncLock
        End Function

        Private Sub Refresh()
            SyncLock SyncRoot
                Dim stamp = If(File.Exists(StoreFile), File.GetLastWriteTimeUtc(StoreFile), Date.MinValue)
                If stamp = _loadedStamp AndAlso Folders.Count > 0 Then Return
                Load()
                _loadedStamp = stamp
            End SyncLock
        End Sub

        Public Function NewId() As Integer
            NextId += 1
            Return NextId
        End Function

        Public Function FindFolder(id As Integer) As FolderData
            Return Folders.FirstOrDefault(Function(f) f.Id = id)
        End Function

        Public Function FindFile(id As Integer) As FileData
            Return Files.FirstOrDefault(Function(f) f.Id = id)
        End Function

        Public Function FindUser(id As Integer) As UserData
            Return Users.FirstOrDefault(Function(u) u.Id = id)
        End Function

        Public Function FindVariable(nameOrId As Object) As VariableData
            If TypeOf nameOrId Is String Then
                Return Variables.FirstOrDefault(Function(v) String.Equals(v.Name, CStr(nameOrId), StringComparison.OrdinalIgnoreCase))
            End If
            Dim id = Convert.ToInt32(nameOrId, CultureInfo.InvariantCulture)
            Return Variables.FirstOrDefault(Function(v) v.Id = id)
        End Function

        Public Function FindState(id As Integer) As StateData
            Return Workflows.SelectMany(Function(w) w.States).FirstOrDefault(Function(s) s.Id = id)
        End Function

        Public Function FindTransition(id As Integer) As TransitionData
            Return Workflows.SelectMany(Function(w) w.Transitions).FirstOrDefault(Function(t) t.Id = id)
        End Function

        Public Function FolderPath(folder As FolderData) As String
            If String.IsNullOrEmpty(folder.RelativePath) Then Return Root
            Return IO.Path.Combine(Root, folder.RelativePath.Replace("/"c, IO.Path.DirectorySeparatorChar))
        End Function

        Public Function FolderFromPath(path As String) As FolderData
            Dim full = IO.Path.GetFullPath(path).TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar)
            Return Folders.FirstOrDefault(Function(f) String.Equals(FolderPath(f).TrimEnd(IO.Path.DirectorySeparatorChar), full, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function FileLocalPath(file As FileData, folderId As Integer) As String
            Dim folder = FindFolder(If(file.FolderIds.Contains(folderId), folderId, file.FolderIds.FirstOrDefault()))
            If folder Is Nothing Then Return String.Empty
            Return IO.Path.Combine(FolderPath(folder), file.Name)
        End Function

        Public Function ParentFolderOf(folder As FolderData) As FolderData
            If String.IsNullOrEmpty(folder.RelativePath) Then Return Nothing
            Dim slash = folder.RelativePath.LastIndexOf("/"c)
            Dim parent = If(slash < 0, String.Empty, folder.RelativePath.Substring(0, slash))
            Return Folders.FirstOrDefault(Function(f) String.Equals(f.RelativePath, parent, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function SubFolders(folder As FolderData) As List(Of FolderData)
            Return Folders.Where(Function(f) Not String.IsNullOrEmpty(f.RelativePath) AndAlso ParentFolderOf(f) Is folder).ToList()
        End Function

        Private Shared Sub ReadVars(parent As XElement, target As List(Of VarValue))
            For Each e In parent.Elements("Var")
                target.Add(New VarValue With {.Name = XStr(e, "name"), .Config = XStr(e, "config"), .Value = XStr(e, "value")})
            Next
        End Sub

        Private Shared Sub WriteVars(parent As XElement, source As List(Of VarValue))
            For Each v In source
                parent.Add(New XElement("Var", New XAttribute("name", v.Name), New XAttribute("config", If(v.Config, String.Empty)), New XAttribute("value", If(v.Value, String.Empty))))
            Next
        End Sub

        Private Shared Function ReadColumns(parent As XElement) As IEnumerable(Of BomColumnData)
            Return parent.Elements("Column").Select(Function(c) New BomColumnData With {.Id = XInt(c, "id"), .Caption = XStr(c, "caption"), .VariableId = XInt(c, "variable")}).ToList()
        End Function

        Private Sub Load()
            Users.Clear() : Variables.Clear() : Workflows.Clear() : SerialNumbers.Clear() : Templates.Clear()
            Folders.Clear() : Files.Clear() : BomLayouts.Clear() : Boms.Clear()
            If File.Exists(StoreFile) Then
                Dim root = XDocument.Load(StoreFile).Root
                NextId = Math.Max(XInt(root, "nextId"), 100)
                For Each e In root.Elements("User")
                    Users.Add(New UserData With {.Id = XInt(e, "id"), .Name = XStr(e, "name"), .Password = XStr(e, "password"), .FullName = XStr(e, "fullName"),
                              .Initials = XStr(e, "initials"), .Email = XStr(e, "email"), .Data = XStr(e, "userData"), .AutoLogin = XBool(e, "autoLogin")})
                Next
                For Each e In root.Elements("Variable")
                    Variables.Add(New VariableData With {.Id = XInt(e, "id"), .Name = XStr(e, "name")})
                Next
                For Each e In root.Elements("Workflow")
                    Dim w As New WorkflowData With {.Id = XInt(e, "id"), .Name = XStr(e, "name")}
                    For Each se In e.Elements("State")
                        w.States.Add(New StateData With {.Id = XInt(se, "id"), .Name = XStr(se, "name"), .WorkflowId = w.Id})
                    Next
                    For Each te In e.Elements("Transition")
                        w.Transitions.Add(New TransitionData With {.Id = XInt(te, "id"), .Name = XStr(te, "name"), .WorkflowId = w.Id, .FromId = XInt(te, "from"), .ToId = XInt(te, "to")})
                    Next
                    Workflows.Add(w)
                Next
                For Each e In root.Elements("SerialNumber")
                    SerialNumbers.Add(New SerialNumberData With {.Name = XStr(e, "name"), .NextValue = XInt(e, "next"), .Format = If(XStr(e, "format").Length = 0, "{0}", XStr(e, "format"))})
                Next
                For Each e In root.Elements("Template")
                    Dim t As New TemplateData With {.Id = XInt(e, "id"), .Name = XStr(e, "name"), .Menu = XStr(e, "menu")}
                    t.Folders.AddRange(e.Elements("Folder").Select(Function(f) XStr(f, "path")))
                    t.FolderVariables.AddRange(e.Elements("FolderVariable").Select(Function(f) New VarValue With {.Name = XStr(f, "name"), .Config = String.Empty, .Value = XStr(f, "value")}))
                    Templates.Add(t)
                Next
                For Each e In root.Elements("Folder")
                    Dim f As New FolderData With {.Id = XInt(e, "id"), .RelativePath = XStr(e, "path").Replace("\"c, "/"c).Trim("/"c)}
                    ReadVars(e, f.Vars)
                    Folders.Add(f)
                Next
                For Each e In root.Elements("File")
                    Dim f As New FileData With {.Id = XInt(e, "id"), .Name = XStr(e, "name"), .StateId = XInt(e, "state"), .LockedBy = XInt(e, "lockedBy"),
                        .LockedOn = XStr(e, "lockedOn"), .LockPath = XStr(e, "lockPath"), .LocalVersion = XInt(e, "localVersion")}
                    f.FolderIds.Add(XInt(e, "folder"))
                    f.FolderIds.AddRange(e.Elements("Share").Select(Function(s) XInt(s, "folder")))
                    ReadVars(e, f.Vars)
                    f.Configurations.AddRange(e.Elements("Configuration").Select(Function(c) XStr(c, "name")))
                    For Each ve In e.Elements("Version")
                        Dim v As New VersionData With {.No = XInt(ve, "no"), .Date = XDate(ve, "date"), .Comment = XStr(ve, "comment"), .UserId = XInt(ve, "user"), .Revision = XStr(ve, "revision")}
                        ReadVars(ve, v.Vars)
                        v.Configurations.AddRange(ve.Elements("Configuration").Select(Function(c) XStr(c, "name")))
                        v.Refs.AddRange(ve.Elements("Ref").Select(Function(r) New RefData With {.FileId = XInt(r, "file"), .FolderId = XInt(r, "folder"), .Version = XInt(r, "version")}))
                        f.Versions.Add(v)
                    Next
                    Files.Add(f)
                Next
                For Each e In root.Elements("BomLayout")
                    Dim l As New BomLayoutData With {.Id = XInt(e, "id"), .Name = XStr(e, "name")}
                    l.Columns.AddRange(ReadColumns(e))
                    BomLayouts.Add(l)
                Next
                For Each e In root.Elements("Bom")
                    Dim bom As New BomData With {.Id = XInt(e, "id"), .Name = XStr(e, "name"), .FileId = XInt(e, "file")}
                    For Each ve In e.Elements("Version")
                        Dim v As New BomVersionData With {.No = XInt(ve, "no"), .Date = XDate(ve, "date"), .Comment = XStr(ve, "comment")}
                        v.Columns.AddRange(ReadColumns(ve))
                        For Each re In ve.Elements("Row")
                            Dim row As New BomRowData With {.Level = XInt(re, "level"), .Path = XStr(re, "path")}
                            For Each ce In re.Elements("Cell")
                                row.Cells(XInt(ce, "column")) = XStr(ce, "value")
                            Next
                            v.Rows.Add(row)
                        Next
                        bom.Versions.Add(v)
                    Next
                    Boms.Add(bom)
                Next
            End If
            If Not Folders.Any(Function(f) String.IsNullOrEmpty(f.RelativePath)) Then
                Folders.Insert(0, New FolderData With {.Id = 1, .RelativePath = String.Empty})
            End If
        End Sub

        Public Sub Save()
            SyncLock SyncRoot
                Dim root As New XElement("Vault", New XAttribute("nextId", NextId))
                For Each u In Users
                    root.Add(New XElement("User", New XAttribute("id", u.Id), New XAttribute("name", u.Name), New XAttribute("password", If(u.Password, "")),
                        New XAttribute("fullName", If(u.FullName, "")), New XAttribute("initials", If(u.Initials, "")), New XAttribute("email", If(u.Email, "")),
                        New XAttribute("userData", If(u.Data, "")), New XAttribute("autoLogin", u.AutoLogin)))
                Next
                For Each v In Variables
                    root.Add(New XElement("Variable", New XAttribute("id", v.Id), New XAttribute("name", v.Name)))
                Next
                For Each w In Workflows
                    Dim e As New XElement("Workflow", New XAttribute("id", w.Id), New XAttribute("name", w.Name))
                    For Each s In w.States
                        e.Add(New XElement("State", New XAttribute("id", s.Id), New XAttribute("name", s.Name)))
                    Next
                    For Each t In w.Transitions
                        e.Add(New XElement("Transition", New XAttribute("id", t.Id), New XAttribute("name", t.Name), New XAttribute("from", t.FromId), New XAttribute("to", t.ToId)))
                    Next
                    root.Add(e)
                Next
                For Each n In SerialNumbers
                    root.Add(New XElement("SerialNumber", New XAttribute("name", n.Name), New XAttribute("next", n.NextValue), New XAttribute("format", n.Format)))
                Next
                For Each t In Templates
                    Dim e As New XElement("Template", New XAttribute("id", t.Id), New XAttribute("name", t.Name), New XAttribute("menu", t.Menu))
                    For Each f In t.Folders
                        e.Add(New XElement("Folder", New XAttribute("path", f)))
                    Next
                    For Each v In t.FolderVariables
                        e.Add(New XElement("FolderVariable", New XAttribute("name", v.Name), New XAttribute("value", If(v.Value, ""))))
                    Next
                    root.Add(e)
                Next
                For Each f In Folders
                    Dim e As New XElement("Folder", New XAttribute("id", f.Id), New XAttribute("path", f.RelativePath))
                    WriteVars(e, f.Vars)
                    root.Add(e)
                Next
                For Each f In Files
                    Dim e As New XElement("File", New XAttribute("id", f.Id), New XAttribute("name", f.Name), New XAttribute("folder", f.FolderIds.FirstOrDefault()),
                        New XAttribute("state", f.StateId), New XAttribute("lockedBy", f.LockedBy), New XAttribute("lockedOn", If(f.LockedOn, "")),
                        New XAttribute("lockPath", If(f.LockPath, "")), New XAttribute("localVersion", f.LocalVersion))
                    For Each sharedFolder In f.FolderIds.Skip(1)
                        e.Add(New XElement("Share", New XAttribute("folder", sharedFolder)))
                    Next
                    WriteVars(e, f.Vars)
                    For Each c In f.Configurations
                        e.Add(New XElement("Configuration", New XAttribute("name", c)))
                    Next
                    For Each v In f.Versions
                        Dim ve As New XElement("Version", New XAttribute("no", v.No), New XAttribute("date", DateText(v.Date)), New XAttribute("comment", If(v.Comment, "")),
                            New XAttribute("user", v.UserId), New XAttribute("revision", If(v.Revision, "")))
                        WriteVars(ve, v.Vars)
                        For Each c In v.Configurations
                            ve.Add(New XElement("Configuration", New XAttribute("name", c)))
                        Next
                        For Each r In v.Refs
                            ve.Add(New XElement("Ref", New XAttribute("file", r.FileId), New XAttribute("folder", r.FolderId), New XAttribute("version", r.Version)))
                        Next
                        e.Add(ve)
                    Next
                    root.Add(e)
                Next
                For Each l In BomLayouts
                    Dim e As New XElement("BomLayout", New XAttribute("id", l.Id), New XAttribute("name", l.Name))
                    For Each c In l.Columns
                        e.Add(New XElement("Column", New XAttribute("id", c.Id), New XAttribute("caption", c.Caption), New XAttribute("variable", c.VariableId)))
                    Next
                    root.Add(e)
                Next
                For Each bom In Boms
                    Dim e As New XElement("Bom", New XAttribute("id", bom.Id), New XAttribute("name", bom.Name), New XAttribute("file", bom.FileId))
                    For Each v In bom.Versions
                        Dim ve As New XElement("Version", New XAttribute("no", v.No), New XAttribute("date", DateText(v.Date)), New XAttribute("comment", If(v.Comment, "")))
                        For Each c In v.Columns
                            ve.Add(New XElement("Column", New XAttribute("id", c.Id), New XAttribute("caption", c.Caption), New XAttribute("variable", c.VariableId)))
                        Next
                        For Each row In v.Rows
                            Dim re As New XElement("Row", New XAttribute("level", row.Level), New XAttribute("path", If(row.Path, "")))
                            For Each cell In row.Cells
                                re.Add(New XElement("Cell", New XAttribute("column", cell.Key), New XAttribute("value", If(cell.Value, ""))))
                            Next
                            ve.Add(re)
                        Next
                        e.Add(ve)
                    Next
                    root.Add(e)
                Next
                Directory.CreateDirectory(StoreFolder)
                Dim document As New XDocument(root)
                document.Save(StoreFile)
                _loadedStamp = File.GetLastWriteTimeUtc(StoreFile)
            End SyncLock
        End Sub
    End Class

End Namespace
