' Stand-in for the SOLIDWORKS PDM Professional (EPDM) interop (EPDM.Interop.epdm): files, folders, users,
' variables and workflows of a vault. Each object reads and changes the vault store (VaultStore.vb); files
' and folders are the real files and folders of the view. Checking a file in copies it to the archive as a
' new version and makes the local copy read-only; checking out makes it writable again.

Imports System.Globalization
Imports System.IO

Namespace EPDM.Interop.epdm

    ''' <summary>A position in a list the enumerating object took when the enumeration began.</summary>
    Friend Class EdmPos
        Implements IEdmPos5

        Private ReadOnly _items As IList(Of Object)
        Private _index As Integer

        Friend Sub New(items As IList(Of Object))
            _items = items
        End Sub

        Public ReadOnly Property IsNull As Boolean Implements IEdmPos5.IsNull
            Get
                Return _index >= _items.Count
            End Get
        End Property

        Friend Shared Function TakeNext(pos As IEdmPos5) As Object
            Dim p = CType(pos, EdmPos)
            If p.IsNull Then Return Nothing
            p._index += 1
            Return p._items(p._index - 1)
        End Function
    End Class

    Friend MustInherit Class EdmObjectBase
        Implements IEdmObject5

        Protected ReadOnly Owner As EdmVault5

        Protected Sub New(owner As EdmVault5)
            Me.Owner = owner
        End Sub

        Protected ReadOnly Property Store As VaultData
            Get
                Return Owner.Data
            End Get
        End Property

        Public MustOverride ReadOnly Property ID As Integer Implements IEdmObject5.ID
        Public MustOverride ReadOnly Property Name As String Implements IEdmObject5.Name
        Public MustOverride ReadOnly Property ObjectType As EdmObjectType Implements IEdmObject5.ObjectType

        Public ReadOnly Property Vault As IEdmVault5 Implements IEdmObject5.Vault
            Get
                Return Owner
            End Get
        End Property

        Public Function IsKindOf(eType As EdmObjectType) As Boolean Implements IEdmObject5.IsKindOf
            Return eType = ObjectType
        End Function
    End Class

    Friend Module VarValues
        Friend Function Find(vars As List(Of VarValue), name As String, config As String) As VarValue
            Return vars.FirstOrDefault(Function(v) String.Equals(v.Name, name, StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(If(v.Config, ""), If(config, ""), StringComparison.OrdinalIgnoreCase))
        End Function

        Friend Sub Assign(vars As List(Of VarValue), name As String, config As String, value As Object)
            Dim text = Convert.ToString(value, CultureInfo.InvariantCulture)
            Dim existing = Find(vars, name, config)
            If existing Is Nothing Then
                vars.Add(New VarValue With {.Name = name, .Config = If(config, ""), .Value = text})
            Else
                existing.Value = text
            End If
        End Sub
    End Module

#Region "Folders"

    Friend Class EdmFolderObject
        Inherits EdmObjectBase
        Implements IEdmFolder9, IEdmEnumeratorVariable5

        Friend ReadOnly Data As FolderData

        Friend Sub New(owner As EdmVault5, data As FolderData)
            MyBase.New(owner)
            Me.Data = data
        End Sub

        Public Overrides ReadOnly Property ID As Integer
            Get
                Return Data.Id
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                If String.IsNullOrEmpty(Data.RelativePath) Then Return Path.GetFileName(Store.Root.TrimEnd(Path.DirectorySeparatorChar))
                Return Data.RelativePath.Substring(Data.RelativePath.LastIndexOf("/"c) + 1)
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType As EdmObjectType
            Get
                Return EdmObjectType.EdmObject_Folder
            End Get
        End Property

        Public ReadOnly Property LocalPath As String Implements IEdmFolder5.LocalPath
            Get
                Return Store.FolderPath(Data)
            End Get
        End Property

        Public ReadOnly Property ParentFolder As IEdmFolder5 Implements IEdmFolder5.ParentFolder
            Get
                Dim parent = Store.ParentFolderOf(Data)
                Return If(parent Is Nothing, Nothing, New EdmFolderObject(Owner, parent))
            End Get
        End Property

        Public Function GetFirstFilePosition() As IEdmPos5 Implements IEdmFolder5.GetFirstFilePosition
            Return New EdmPos(Store.Files.Where(Function(f) f.FolderIds.Contains(Data.Id)).Select(Function(f) CObj(New EdmFileObject(Owner, f))).ToList())
        End Function

        Public Function GetNextFile(poPos As IEdmPos5) As IEdmFile5 Implements IEdmFolder5.GetNextFile
            Return CType(EdmPos.TakeNext(poPos), IEdmFile5)
        End Function

        Public Function GetFirstSubFolderPosition() As IEdmPos5 Implements IEdmFolder5.GetFirstSubFolderPosition
            Return New EdmPos(Store.SubFolders(Data).Select(Function(f) CObj(New EdmFolderObject(Owner, f))).ToList())
        End Function

        Public Function GetNextSubFolder(poPos As IEdmPos5) As IEdmFolder5 Implements IEdmFolder5.GetNextSubFolder
            Return CType(EdmPos.TakeNext(poPos), IEdmFolder5)
        End Function

        Public Function GetFile(bsFileName As String) As IEdmFile5 Implements IEdmFolder5.GetFile
            Dim file = Store.Files.FirstOrDefault(Function(f) f.FolderIds.Contains(Data.Id) AndAlso String.Equals(f.Name, bsFileName, StringComparison.OrdinalIgnoreCase))
            Return If(file Is Nothing, Nothing, New EdmFileObject(Owner, file))
        End Function

        Public Function GetSubFolder(bsFolderName As String) As IEdmFolder5 Implements IEdmFolder5.GetSubFolder
            Dim folder = Store.SubFolders(Data).FirstOrDefault(Function(f) String.Equals(f.RelativePath.Substring(f.RelativePath.LastIndexOf("/"c) + 1), bsFolderName, StringComparison.OrdinalIgnoreCase))
            Return If(folder Is Nothing, Nothing, New EdmFolderObject(Owner, folder))
        End Function

        Public Function AddFolder(lParentWnd As Integer, bsFolderName As String) As IEdmFolder5 Implements IEdmFolder5.AddFolder
            Dim s = Store
            SyncLock s.SyncRoot
                If GetSubFolder(bsFolderName) IsNot Nothing Then Throw Fail(EdmErrors.AlreadyExists, bsFolderName)
                Dim relative = If(String.IsNullOrEmpty(Data.RelativePath), bsFolderName, Data.RelativePath & "/" & bsFolderName)
                Dim folder As New FolderData With {.Id = s.NewId(), .RelativePath = relative}
                Directory.CreateDirectory(s.FolderPath(folder))
                s.Folders.Add(folder)
                s.Save()
                Return New EdmFolderObject(Owner, folder)
            End SyncLock
        End Function

        ''' <summary>Copies the file into this folder (unless it is there already) and adds it checked out to the user.</summary>
        Public Function AddFile(lParentWnd As Integer, bsSrcPath As String, Optional bsNewFileName As String = "", Optional lEdmAddFlags As Integer = 0) As Integer Implements IEdmFolder5.AddFile
            Dim s = Store
            SyncLock s.SyncRoot
                Dim fileName = If(String.IsNullOrEmpty(bsNewFileName), Path.GetFileName(bsSrcPath), bsNewFileName)
                If GetFile(fileName) IsNot Nothing Then Throw Fail(EdmErrors.AlreadyExists, fileName)
                If Not File.Exists(bsSrcPath) Then Throw New FileNotFoundException(bsSrcPath)
                Dim target = Path.Combine(LocalPath, fileName)
                If Not String.Equals(Path.GetFullPath(bsSrcPath), Path.GetFullPath(target), StringComparison.OrdinalIgnoreCase) Then
                    File.Copy(bsSrcPath, target, True)
                End If
                Dim initialState = s.Workflows.SelectMany(Function(w) w.States).FirstOrDefault()
                Dim record As New FileData With {
                    .Id = s.NewId(), .Name = fileName, .StateId = If(initialState Is Nothing, 0, initialState.Id),
                    .LockedBy = Owner.UserId, .LockedOn = Environment.MachineName, .LockPath = target, .LocalVersion = 0}
                record.FolderIds.Add(Data.Id)
                s.Files.Add(record)
                s.Save()
                Return record.Id
            End SyncLock
        End Function

        Public Sub AddFiles(lParentWnd As Integer, ByRef ppoFiles As EdmAddFileInfo(), Optional poCallback As IEdmCallback6 = Nothing) Implements IEdmFolder5.AddFiles
            If ppoFiles Is Nothing Then Return
            If poCallback IsNot Nothing Then poCallback.SetProgressRange(0, ppoFiles.Length)
            For index = 0 To ppoFiles.Length - 1
                Try
                    ppoFiles(index).mlFileID = AddFile(lParentWnd, ppoFiles(index).mbsPath, ppoFiles(index).mbsNewName, ppoFiles(index).mlEdmAddFlags)
                Catch ex As Exception When poCallback IsNot Nothing
                    poCallback.MsgBox(lParentWnd, 0, ex.Message)
                End Try
                If poCallback IsNot Nothing Then poCallback.SetProgress(0, index + 1, ppoFiles(index).mbsPath)
            Next
        End Sub

        Public Function GetVar(bsVarName As String, bsCfgName As String, ByRef poRetValue As Object) As Boolean Implements IEdmEnumeratorVariable5.GetVar
            Dim value = VarValues.Find(Data.Vars, bsVarName, bsCfgName)
            If value Is Nothing Then
                poRetValue = Nothing
                Return False
            End If
            poRetValue = value.Value
            Return True
        End Function

        Public Sub SetVar(bsVarName As String, bsCfgName As String, ByRef poValue As Object, Optional bOnlyIfPartOfCard As Boolean = False) Implements IEdmEnumeratorVariable5.SetVar
            Dim s = Store
            SyncLock s.SyncRoot
                If s.FindVariable(bsVarName) Is Nothing Then Throw Fail(EdmErrors.VariableNotFound, bsVarName)
                VarValues.Assign(Data.Vars, bsVarName, bsCfgName, poValue)
                s.Save()
            End SyncLock
        End Sub

        Public Sub CloseFile(bFlushChanges As Boolean) Implements IEdmEnumeratorVariable5.CloseFile
        End Sub
    End Class

#End Region

#Region "Files"

    Friend Class EdmFileObject
        Inherits EdmObjectBase
        Implements IEdmFile11, IEdmEnumeratorVersion5

        Friend ReadOnly Data As FileData

        Friend Sub New(owner As EdmVault5, data As FileData)
            MyBase.New(owner)
            Me.Data = data
        End Sub

        Public Overrides ReadOnly Property ID As Integer
            Get
                Return Data.Id
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                Return Data.Name
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType As EdmObjectType
            Get
                Return EdmObjectType.EdmObject_File
            End Get
        End Property

        Public ReadOnly Property CurrentVersion As Integer Implements IEdmFile5.CurrentVersion
            Get
                Return Data.CurrentVersion
            End Get
        End Property

        Public ReadOnly Property CurrentState As IEdmState5 Implements IEdmFile5.CurrentState
            Get
                Dim state = Store.FindState(Data.StateId)
                Return If(state Is Nothing, Nothing, New EdmStateObject(Owner, state))
            End Get
        End Property

        Public ReadOnly Property IsLocked As Boolean Implements IEdmFile5.IsLocked
            Get
                Return Data.LockedBy <> 0
            End Get
        End Property

        Public ReadOnly Property LockedByUser As IEdmUser5 Implements IEdmFile5.LockedByUser
            Get
                Dim user = Store.FindUser(Data.LockedBy)
                Return If(user Is Nothing, Nothing, New EdmUserObject(Owner, user))
            End Get
        End Property

        Public ReadOnly Property LockedOnComputer As String Implements IEdmFile5.LockedOnComputer
            Get
                Return If(Data.LockedOn, String.Empty)
            End Get
        End Property

        Public ReadOnly Property LockPath As String Implements IEdmFile5.LockPath
            Get
                Return If(Data.LockPath, String.Empty)
            End Get
        End Property

        Public Function GetLocalPath(lFolderID As Integer) As String Implements IEdmFile5.GetLocalPath
            Return Store.FileLocalPath(Data, lFolderID)
        End Function

        Private Function LocalPathOf(folderIdOrPath As Object) As String
            If TypeOf folderIdOrPath Is String Then Return CStr(folderIdOrPath)
            Return Store.FileLocalPath(Data, Convert.ToInt32(folderIdOrPath, CultureInfo.InvariantCulture))
        End Function

        ''' <summary>-1 when there is no local copy; 0 for a copy never checked in.</summary>
        Public Function GetLocalVersionNo(oFolderIDorPath As Object) As Integer Implements IEdmFile5.GetLocalVersionNo
            If Not File.Exists(LocalPathOf(oFolderIDorPath)) Then Return -1
            Return Data.LocalVersion
        End Function

        Public Function GetLocalRevisionName(oFolderIDorPath As Object) As String Implements IEdmFile5.GetLocalRevisionName
            If Not File.Exists(LocalPathOf(oFolderIDorPath)) Then Return String.Empty
            Dim version = Data.Versions.FirstOrDefault(Function(v) v.No = Data.LocalVersion)
            Return If(version Is Nothing, String.Empty, If(version.Revision, String.Empty))
        End Function

        Public Function GetFirstFolderPosition() As IEdmPos5 Implements IEdmFile5.GetFirstFolderPosition
            Return New EdmPos(Data.FolderIds.Select(Function(id) Store.FindFolder(id)).Where(Function(f) f IsNot Nothing).Select(Function(f) CObj(New EdmFolderObject(Owner, f))).ToList())
        End Function

        Public Function GetNextFolder(poPos As IEdmPos5) As IEdmFolder5 Implements IEdmFile5.GetNextFolder
            Return CType(EdmPos.TakeNext(poPos), IEdmFolder5)
        End Function

        Private Function LatestVersion() As VersionData
            Return Data.Versions.OrderByDescending(Function(v) v.No).FirstOrDefault()
        End Function

        Private Sub CopyFromArchive(version As Integer, target As String, makeReadOnly As Boolean)
            If File.Exists(target) Then File.SetAttributes(target, File.GetAttributes(target) And Not FileAttributes.ReadOnly)
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            File.Copy(Store.ArchivePath(Data.Id, version), target, True)
            If makeReadOnly Then File.SetAttributes(target, File.GetAttributes(target) Or FileAttributes.ReadOnly)
        End Sub

        ''' <summary>Checks out; a missing or older local copy is replaced by the latest version first.</summary>
        Public Sub LockFile(lParentFolderID As Integer, lParentWnd As Integer, Optional lEdmLockFlags As Integer = 0) Implements IEdmFile5.LockFile
            Dim s = Store
            SyncLock s.SyncRoot
                If Data.LockedBy <> 0 Then Throw Fail(EdmErrors.FileLocked, Data.Name)
                Dim local = s.FileLocalPath(Data, lParentFolderID)
                If Data.CurrentVersion > 0 AndAlso (Not File.Exists(local) OrElse Data.LocalVersion < Data.CurrentVersion) Then
                    CopyFromArchive(Data.CurrentVersion, local, False)
                    Data.LocalVersion = Data.CurrentVersion
                End If
                If File.Exists(local) Then File.SetAttributes(local, File.GetAttributes(local) And Not FileAttributes.ReadOnly)
                Data.LockedBy = Owner.UserId
                Data.LockedOn = Environment.MachineName
                Data.LockPath = local
                s.Save()
            End SyncLock
        End Sub

        ''' <summary>Checks in: a new version is made when the file is new or its content or card values changed.</summary>
        Public Sub UnlockFile(lParentWnd As Integer, bsComment As String, Optional lEdmUnlockFlags As Integer = 0, Optional poIEdmRefCallback As Object = Nothing) Implements IEdmFile5.UnlockFile
            Dim s = Store
            SyncLock s.SyncRoot
                If Data.LockedBy <> Owner.UserId Then Throw Fail(EdmErrors.FileNotLocked, Data.Name)
                Dim local = If(String.IsNullOrEmpty(Data.LockPath), s.FileLocalPath(Data, 0), Data.LockPath)
                If Not File.Exists(local) Then Throw New FileNotFoundException(local)
                Dim latest = LatestVersion()
                Dim changed = latest Is Nothing OrElse
                    Not File.ReadAllBytes(local).SequenceEqual(File.ReadAllBytes(s.ArchivePath(Data.Id, latest.No))) OrElse
                    Not SameValues(latest.Vars, Data.Vars) OrElse
                    Not latest.Configurations.SequenceEqual(Data.Configurations)
                If changed Then
                    Dim version As New VersionData With {
                        .No = Data.CurrentVersion + 1, .Date = Date.Now, .Comment = If(bsComment, String.Empty), .UserId = Owner.UserId,
                        .Revision = If(latest Is Nothing, String.Empty, latest.Revision)}
                    version.Vars.AddRange(Data.Vars.Select(Function(v) New VarValue With {.Name = v.Name, .Config = v.Config, .Value = v.Value}))
                    version.Configurations.AddRange(Data.Configurations)
                    If latest IsNot Nothing Then version.Refs.AddRange(latest.Refs.Select(Function(r) New RefData With {.FileId = r.FileId, .FolderId = r.FolderId, .Version = r.Version}))
                    Dim archive = s.ArchivePath(Data.Id, version.No)
                    Directory.CreateDirectory(Path.GetDirectoryName(archive))
                    File.Copy(local, archive, True)
                    Data.Versions.Add(version)
                End If
                Data.LocalVersion = Data.CurrentVersion
                Data.LockedBy = 0
                Data.LockedOn = String.Empty
                Data.LockPath = String.Empty
                File.SetAttributes(local, File.GetAttributes(local) Or FileAttributes.ReadOnly)
                s.Save()
            End SyncLock
        End Sub

        Private Shared Function SameValues(a As List(Of VarValue), b As List(Of VarValue)) As Boolean
            If a.Count <> b.Count Then Return False
            Return a.All(Function(x) b.Any(Function(y) String.Equals(x.Name, y.Name, StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(x.Config, y.Config, StringComparison.OrdinalIgnoreCase) AndAlso x.Value = y.Value))
        End Function

        ''' <summary>Undoes a check-out: the local copy and the card values go back to the latest version.</summary>
        Public Sub UndoLockFile(lParentWnd As Integer, Optional bForce As Boolean = False) Implements IEdmFile5.UndoLockFile
            Dim s = Store
            SyncLock s.SyncRoot
                If Data.LockedBy = 0 OrElse (Data.LockedBy <> Owner.UserId AndAlso Not bForce) Then Throw Fail(EdmErrors.FileNotLocked, Data.Name)
                Dim local = If(String.IsNullOrEmpty(Data.LockPath), s.FileLocalPath(Data, 0), Data.LockPath)
                Dim latest = LatestVersion()
                If latest IsNot Nothing Then
                    CopyFromArchive(latest.No, local, True)
                    Data.Vars.Clear()
                    Data.Vars.AddRange(latest.Vars.Select(Function(v) New VarValue With {.Name = v.Name, .Config = v.Config, .Value = v.Value}))
                    Data.Configurations.Clear()
                    Data.Configurations.AddRange(latest.Configurations)
                End If
                Data.LocalVersion = Data.CurrentVersion
                Data.LockedBy = 0
                Data.LockedOn = String.Empty
                Data.LockPath = String.Empty
                s.Save()
            End SyncLock
        End Sub

        ''' <summary>
        ''' Copies a version (0 or Nothing: the latest; text: the latest version of that revision) to the view
        ''' folder given by id, to the given path, or to the file's first folder. The path written is handed back.
        ''' </summary>
        Public Sub GetFileCopy(lParentWnd As Integer, Optional oVersionNoOrRevisionName As Object = Nothing, Optional ByRef oPathOrFolderID As Object = Nothing, Optional lEdmGetFlags As Integer = 0, Optional bsSubFolder As String = "") Implements IEdmFile5.GetFileCopy
            GetCopy(oVersionNoOrRevisionName, oPathOrFolderID, lEdmGetFlags, bsSubFolder, New HashSet(Of Integer))
        End Sub

        Friend Sub GetCopy(versionOrRevision As Object, ByRef pathOrFolderId As Object, flags As Integer, subFolder As String, visited As HashSet(Of Integer))
            Dim s = Store
            SyncLock s.SyncRoot
                visited.Add(Data.Id)
                Dim version = ResolveVersion(versionOrRevision)
                Dim versionData = Data.Versions.FirstOrDefault(Function(v) v.No = version)
                If versionData Is Nothing Then Throw Fail(EdmErrors.NoVersion, Data.Name)

                Dim target As String
                If TypeOf pathOrFolderId Is String AndAlso Not String.IsNullOrEmpty(CStr(pathOrFolderId)) Then
                    target = CStr(pathOrFolderId)
                    If Directory.Exists(target) Then target = Path.Combine(target, Data.Name)
                ElseIf pathOrFolderId IsNot Nothing AndAlso Not TypeOf pathOrFolderId Is String Then
                    target = s.FileLocalPath(Data, Convert.ToInt32(pathOrFolderId, CultureInfo.InvariantCulture))
                Else
                    target = s.FileLocalPath(Data, 0)
                End If
                If Not String.IsNullOrEmpty(subFolder) Then target = Path.Combine(Path.GetDirectoryName(target), subFolder, Path.GetFileName(target))

                Dim isViewCopy = Data.FolderIds.Any(Function(id) String.Equals(s.FileLocalPath(Data, id), Path.GetFullPath(target), StringComparison.OrdinalIgnoreCase))
                Dim lockedHere = isViewCopy AndAlso Data.LockedBy = Owner.UserId
                If Not lockedHere Then
                    CopyFromArchive(version, target, isViewCopy OrElse (flags And EdmGetFlag.EdmGet_MakeReadOnly) <> 0)
                    If isViewCopy Then Data.LocalVersion = version
                End If
                pathOrFolderId = target

                If (flags And EdmGetFlag.EdmGet_Refs) <> 0 Then
                    For Each reference In versionData.Refs
                        If visited.Contains(reference.FileId) Then Continue For
                        Dim referenced = s.FindFile(reference.FileId)
                        If referenced Is Nothing Then Continue For
                        Dim referencedFile As New EdmFileObject(Owner, referenced)
                        Dim referencedLocal = s.FileLocalPath(referenced, reference.FolderId)
                        If (flags And EdmGetFlag.EdmGet_RefsOnlyMissing) <> 0 AndAlso File.Exists(referencedLocal) Then Continue For
                        If referenced.LockedBy = Owner.UserId AndAlso (flags And EdmGetFlag.EdmGet_RefsOverwriteLocked) = 0 Then Continue For
                        Dim referencedVersion As Object = If((flags And EdmGetFlag.EdmGet_RefsLatestVersion) <> 0, 0, reference.Version)
                        Dim referencedTarget As Object = reference.FolderId
                        referencedFile.GetCopy(referencedVersion, referencedTarget, flags, String.Empty, visited)
                    Next
                End If
                s.Save()
            End SyncLock
        End Sub

        Private Function ResolveVersion(versionOrRevision As Object) As Integer
            If versionOrRevision Is Nothing OrElse TypeOf versionOrRevision Is DBNull Then Return Data.CurrentVersion
            Dim number As Integer
            If TypeOf versionOrRevision Is String Then
                Dim text = CStr(versionOrRevision)
                If text.Length = 0 Then Return Data.CurrentVersion
                If Not Integer.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, number) Then
                    Dim revision = Data.Versions.Where(Function(v) String.Equals(v.Revision, text, StringComparison.OrdinalIgnoreCase)).OrderByDescending(Function(v) v.No).FirstOrDefault()
                    If revision Is Nothing Then Throw Fail(EdmErrors.NoVersion, Data.Name & " " & text)
                    Return revision.No
                End If
            Else
                number = Convert.ToInt32(versionOrRevision, CultureInfo.InvariantCulture)
            End If
            Return If(number <= 0, Data.CurrentVersion, number)
        End Function

        Public Function GetReferenceTree(lParentFolderID As Integer, Optional lVersion As Integer = 0) As IEdmReference5 Implements IEdmFile5.GetReferenceTree
            Return New EdmReferenceObject(Owner, Data, lParentFolderID, If(lVersion <= 0, Data.CurrentVersion, lVersion))
        End Function

        Public Function GetConfigurations(Optional lVersion As Integer = 0) As EdmStrLst5 Implements IEdmFile5.GetConfigurations
            Dim version = Data.VersionOrNothing(lVersion)
            Return New EdmStringList(If(version Is Nothing, Data.Configurations, version.Configurations))
        End Function

        Public Function GetEnumeratorVariable(Optional bsCfgName As String = "") As IEdmEnumeratorVariable5 Implements IEdmFile5.GetEnumeratorVariable
            Return New EdmFileVariables(Owner, Data)
        End Function

        Public Function GetComputedBOM(oBomLayoutNameOrID As Object, lVersionNo As Integer, bsConfiguration As String, lEdmBomFlags As Integer) As IEdmBomView Implements IEdmFile5.GetComputedBOM
            Dim s = Store
            Dim layout = If(TypeOf oBomLayoutNameOrID Is String,
                s.BomLayouts.FirstOrDefault(Function(l) String.Equals(l.Name, CStr(oBomLayoutNameOrID), StringComparison.OrdinalIgnoreCase)),
                s.BomLayouts.FirstOrDefault(Function(l) l.Id = Convert.ToInt32(oBomLayoutNameOrID, CultureInfo.InvariantCulture)))
            If layout Is Nothing Then Throw Fail(EdmErrors.ObjectNotFound, Convert.ToString(oBomLayoutNameOrID, CultureInfo.InvariantCulture))
            Dim rows As New List(Of BomRowData)
            Dim asBuilt = (lEdmBomFlags And EdmBomFlag.EdmBf_AsBuilt) <> 0
            AddBomRows(rows, layout, Data, If(lVersionNo <= 0, Data.CurrentVersion, lVersionNo), bsConfiguration, asBuilt, 1, New HashSet(Of Integer) From {Data.Id})
            Return New EdmBomViewObject(layout.Columns, rows)
        End Function

        ''' <summary>One row per reference, children indented below their parent; cells are card values of the row's file.</summary>
        Private Sub AddBomRows(rows As List(Of BomRowData), layout As BomLayoutData, file As FileData, version As Integer, configuration As String, asBuilt As Boolean, level As Integer, path As HashSet(Of Integer))
            Dim s = Store
            Dim versionData = file.Versions.FirstOrDefault(Function(v) v.No = version)
            If versionData Is Nothing Then Return
            For Each reference In versionData.Refs
                Dim child = s.FindFile(reference.FileId)
                If child Is Nothing OrElse path.Contains(child.Id) Then Continue For
                Dim childVersion = If(asBuilt AndAlso reference.Version > 0, reference.Version, child.CurrentVersion)
                Dim vars = If(child.VersionOrNothing(childVersion) Is Nothing, child.Vars, child.VersionOrNothing(childVersion).Vars)
                Dim row As New BomRowData With {.Level = level, .Path = s.FileLocalPath(child, reference.FolderId)}
                For Each column In layout.Columns
                    Dim variable = s.FindVariable(column.VariableId)
                    If variable Is Nothing Then Continue For
                    Dim value = If(VarValues.Find(vars, variable.Name, configuration), VarValues.Find(vars, variable.Name, "@"))
                    If value IsNot Nothing Then row.Cells(column.Id) = value.Value
                Next
                rows.Add(row)
                path.Add(child.Id)
                AddBomRows(rows, layout, child, childVersion, configuration, asBuilt, level + 1, path)
                path.Remove(child.Id)
            Next
        End Sub

        Public Sub GetDerivedBOMs(ByRef ppoDerivedBOMs As EdmBomInfo()) Implements IEdmFile5.GetDerivedBOMs
            ppoDerivedBOMs = Store.Boms.Where(Function(b) b.FileId = Data.Id).Select(Function(b) New EdmBomInfo With {.mlBomID = b.Id, .mbsBomName = b.Name}).ToArray()
        End Sub

        Public Function GetFirstVersionPosition() As IEdmPos5 Implements IEdmEnumeratorVersion5.GetFirstVersionPosition
            Return New EdmPos(Data.Versions.OrderBy(Function(v) v.No).Select(Function(v) CObj(New EdmVersionObject(Owner, Data, v))).ToList())
        End Function

        Public Function GetNextVersion(poPos As IEdmPos5) As IEdmVersion5 Implements IEdmEnumeratorVersion5.GetNextVersion
            Return CType(EdmPos.TakeNext(poPos), IEdmVersion5)
        End Function
    End Class

    Friend Class EdmVersionObject
        Implements IEdmVersion8

        Private ReadOnly _owner As EdmVault5
        Private ReadOnly _file As FileData
        Private ReadOnly _data As VersionData

        Friend Sub New(owner As EdmVault5, file As FileData, data As VersionData)
            _owner = owner
            _file = file
            _data = data
        End Sub

        Public ReadOnly Property VersionNo As Integer Implements IEdmVersion5.VersionNo
            Get
                Return _data.No
            End Get
        End Property

        Public ReadOnly Property VersionDate As Date Implements IEdmVersion5.VersionDate
            Get
                Return _data.Date
            End Get
        End Property

        Public ReadOnly Property Comment As String Implements IEdmVersion5.Comment
            Get
                Return If(_data.Comment, String.Empty)
            End Get
        End Property

        Public ReadOnly Property File As IEdmFile5 Implements IEdmVersion5.File
            Get
                Return New EdmFileObject(_owner, _file)
            End Get
        End Property
    End Class

    ''' <summary>A node of a reference tree: a file, the folder it is in and the version referred to.</summary>
    Friend Class EdmReferenceObject
        Implements IEdmReference10

        Private ReadOnly _owner As EdmVault5
        Private ReadOnly _file As FileData
        Private ReadOnly _folderId As Integer
        Private ReadOnly _version As Integer

        Friend Sub New(owner As EdmVault5, file As FileData, folderId As Integer, version As Integer)
            _owner = owner
            _file = file
            _folderId = folderId
            _version = version
        End Sub

        Public ReadOnly Property Name As String Implements IEdmReference5.Name
            Get
                Return _file.Name
            End Get
        End Property

        Public ReadOnly Property File As IEdmFile5 Implements IEdmReference5.File
            Get
                Return New EdmFileObject(_owner, _file)
            End Get
        End Property

        Public ReadOnly Property FolderID As Integer Implements IEdmReference5.FolderID
            Get
                Return If(_file.FolderIds.Contains(_folderId), _folderId, _file.FolderIds.FirstOrDefault())
            End Get
        End Property

        Public ReadOnly Property VersionRef As Integer Implements IEdmReference5.VersionRef
            Get
                Return _version
            End Get
        End Property

        Public ReadOnly Property FoundPath As String Implements IEdmReference5.FoundPath
            Get
                Return _owner.Data.FileLocalPath(_file, _folderId)
            End Get
        End Property

        ''' <summary>Static references keep the version recorded at check-in; otherwise children are at their latest version.</summary>
        Public Function GetFirstChildPosition4(ByRef bsConfiguration As String, bIncludeRefs As Boolean, bUseVersionBom As Boolean, bIncludeFileAddedViaRefOption As Boolean, lEdmRefFlags As Integer, bsVariableName As String, lVersion As Integer) As IEdmPos5 Implements IEdmReference5.GetFirstChildPosition4
            Dim s = _owner.Data
            Dim version = If(lVersion > 0, lVersion, _version)
            Dim versionData = _file.Versions.FirstOrDefault(Function(v) v.No = version)
            Dim children As New List(Of Object)
            If versionData IsNot Nothing Then
                For Each reference In versionData.Refs
                    Dim child = s.FindFile(reference.FileId)
                    If child Is Nothing Then Continue For
                    Dim childVersion = If((lEdmRefFlags And EdmRefFlags.EdmRef_Static) <> 0 AndAlso reference.Version > 0, reference.Version, child.CurrentVersion)
                    children.Add(New EdmReferenceObject(_owner, child, reference.FolderId, childVersion))
                Next
            End If
            Return New EdmPos(children)
        End Function

        Public Function GetNextChild(poPos As IEdmPos5) As IEdmReference5 Implements IEdmReference5.GetNextChild
            Return CType(EdmPos.TakeNext(poPos), IEdmReference5)
        End Function
    End Class

    Friend Class EdmStringList
        Implements EdmStrLst5

        Private ReadOnly _items As List(Of String)

        Friend Sub New(items As IEnumerable(Of String))
            _items = items.ToList()
        End Sub

        Public ReadOnly Property Count As Integer Implements IEdmStrLst5.Count
            Get
                Return _items.Count
            End Get
        End Property

        Public Function GetHeadPosition() As IEdmPos5 Implements IEdmStrLst5.GetHeadPosition
            Return New EdmPos(_items.Cast(Of Object)().ToList())
        End Function

        Public Function GetNext(poPos As IEdmPos5) As String Implements IEdmStrLst5.GetNext
            Return CStr(EdmPos.TakeNext(poPos))
        End Function
    End Class

#End Region

#Region "Card values"

    ''' <summary>Card values of a file: the values being edited, and those of each checked-in version.</summary>
    Friend Class EdmFileVariables
        Implements IEdmEnumeratorVariable9

        Private ReadOnly _owner As EdmVault5
        Private ReadOnly _file As FileData

        Friend Sub New(owner As EdmVault5, file As FileData)
            _owner = owner
            _file = file
        End Sub

        Public Function GetVar(bsVarName As String, bsCfgName As String, ByRef poRetValue As Object) As Boolean Implements IEdmEnumeratorVariable5.GetVar
            Dim value = VarValues.Find(_file.Vars, bsVarName, bsCfgName)
            If value Is Nothing Then
                poRetValue = Nothing
                Return False
            End If
            poRetValue = value.Value
            Return True
        End Function

        Public Sub SetVar(bsVarName As String, bsCfgName As String, ByRef poValue As Object, Optional bOnlyIfPartOfCard As Boolean = False) Implements IEdmEnumeratorVariable5.SetVar
            Dim s = _owner.Data
            SyncLock s.SyncRoot
                If s.FindVariable(bsVarName) Is Nothing Then Throw Fail(EdmErrors.VariableNotFound, bsVarName)
                VarValues.Assign(_file.Vars, bsVarName, bsCfgName, poValue)
                s.Save()
            End SyncLock
        End Sub

        Public Sub CloseFile(bFlushChanges As Boolean) Implements IEdmEnumeratorVariable5.CloseFile
        End Sub

        ''' <summary>One value object per variable that has a value, and every configuration that has one.</summary>
        Public Sub GetVersionVars(lVersion As Integer, lFolderID As Integer, ByRef ppoRetVars As Object(), ByRef ppoRetConfs As String(), ByRef poRetData As EdmGetVarData) Implements IEdmEnumeratorVariable9.GetVersionVars
            Dim s = _owner.Data
            Dim version = _file.VersionOrNothing(lVersion)
            Dim vars = If(version Is Nothing, _file.Vars, version.Vars)
            ppoRetConfs = vars.Select(Function(v) If(v.Config, "")).Distinct(StringComparer.OrdinalIgnoreCase).ToArray()
            ppoRetVars = vars.GroupBy(Function(v) v.Name, StringComparer.OrdinalIgnoreCase).
                Select(Function(g)
                           Dim variable = s.FindVariable(g.Key)
                           Return CObj(New EdmVariableValue(g.Key, If(variable Is Nothing, 0, variable.Id), g.ToList()))
                       End Function).ToArray()
            poRetData.mlVersionNo = If(version Is Nothing, _file.CurrentVersion, version.No)
        End Sub
    End Class

    Friend Class EdmVariableValue
        Implements IEdmVariableValue6

        Private ReadOnly _name As String
        Private ReadOnly _id As Integer
        Private ReadOnly _values As List(Of VarValue)

        Friend Sub New(name As String, id As Integer, values As List(Of VarValue))
            _name = name
            _id = id
            _values = values
        End Sub

        Public ReadOnly Property VariableName As String Implements IEdmVariableValue6.VariableName
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property VariableID As Integer Implements IEdmVariableValue6.VariableID
            Get
                Return _id
            End Get
        End Property

        ''' <summary>An empty text value where the configuration has none.</summary>
        Public Function GetValue(bsCfgName As String) As Object Implements IEdmVariableValue6.GetValue
            Dim value = _values.FirstOrDefault(Function(v) String.Equals(If(v.Config, ""), If(bsCfgName, ""), StringComparison.OrdinalIgnoreCase))
            Return If(value Is Nothing, String.Empty, value.Value)
        End Function
    End Class

    Friend Class EdmBatchUpdate
        Implements IEdmBatchUpdate2

        Private ReadOnly _owner As EdmVault5
        Private ReadOnly _pending As New List(Of Tuple(Of Integer, Integer, Object, String))

        Friend Sub New(owner As EdmVault5)
            _owner = owner
        End Sub

        Public Sub SetVar(lFileID As Integer, lVariableID As Integer, ByRef poValue As Object, bsCfgName As String, Optional lEdmBatchFlags As Integer = 0) Implements IEdmBatchUpdate2.SetVar
            _pending.Add(Tuple.Create(lFileID, lVariableID, poValue, bsCfgName))
        End Sub

        ''' <summary>Writes every queued value it can; returns how many could not be written and why.</summary>
        Public Function CommitUpdate(ByRef ppoErrors As EdmBatchError2(), Optional poCallback As Object = Nothing) As Integer Implements IEdmBatchUpdate2.CommitUpdate
            Dim s = _owner.Data
            Dim errors As New List(Of EdmBatchError2)
            SyncLock s.SyncRoot
                For Each item In _pending
                    Dim file = s.FindFile(item.Item1)
                    Dim variable = s.FindVariable(item.Item2)
                    If file Is Nothing OrElse variable Is Nothing Then
                        errors.Add(New EdmBatchError2 With {
                            .mlErrorCode = If(file Is Nothing, EdmErrors.ObjectNotFound, EdmErrors.VariableNotFound),
                            .mlFileID = item.Item1, .mlVariableID = item.Item2, .mbsConfiguration = item.Item4})
                        Continue For
                    End If
                    VarValues.Assign(file.Vars, variable.Name, item.Item4, item.Item3)
                Next
                _pending.Clear()
                s.Save()
            End SyncLock
            ppoErrors = errors.ToArray()
            Return errors.Count
        End Function
    End Class

    Friend Class EdmVariableObject
        Inherits EdmObjectBase
        Implements IEdmVariable5

        Private ReadOnly _data As VariableData

        Friend Sub New(owner As EdmVault5, data As VariableData)
            MyBase.New(owner)
            _data = data
        End Sub

        Public Overrides ReadOnly Property ID As Integer
            Get
                Return _data.Id
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                Return _data.Name
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType As EdmObjectType
            Get
                Return EdmObjectType.EdmObject_Variable
            End Get
        End Property
    End Class

    Friend Class EdmVariableMgr
        Implements IEdmVariableMgr6

        Private ReadOnly _owner As EdmVault5

        Friend Sub New(owner As EdmVault5)
            _owner = owner
        End Sub

        Public Function GetVariable(oNameOrID As Object) As IEdmVariable5 Implements IEdmVariableMgr5.GetVariable
            Dim variable = _owner.Data.FindVariable(oNameOrID)
            Return If(variable Is Nothing, Nothing, New EdmVariableObject(_owner, variable))
        End Function

        Public Function GetFirstVariablePosition() As IEdmPos5 Implements IEdmVariableMgr5.GetFirstVariablePosition
            Return New EdmPos(_owner.Data.Variables.Select(Function(v) CObj(New EdmVariableObject(_owner, v))).ToList())
        End Function

        Public Function GetNextVariable(poPos As IEdmPos5) As IEdmVariable5 Implements IEdmVariableMgr5.GetNextVariable
            Return CType(EdmPos.TakeNext(poPos), IEdmVariable5)
        End Function
    End Class

#End Region

#Region "Users and workflows"

    Friend Class EdmUserObject
        Inherits EdmObjectBase
        Implements IEdmUser10

        Private ReadOnly _data As UserData

        Friend Sub New(owner As EdmVault5, data As UserData)
            MyBase.New(owner)
            _data = data
        End Sub

        Public Overrides ReadOnly Property ID As Integer
            Get
                Return _data.Id
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                Return _data.Name
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType As EdmObjectType
            Get
                Return EdmObjectType.EdmObject_User
            End Get
        End Property

        Public ReadOnly Property IsLoggedIn As Boolean Implements IEdmUser5.IsLoggedIn
            Get
                Return Owner.UserId = _data.Id
            End Get
        End Property

        Public ReadOnly Property FullName As String Implements IEdmUser10.FullName
            Get
                Return If(_data.FullName, String.Empty)
            End Get
        End Property

        Public ReadOnly Property Initials As String Implements IEdmUser10.Initials
            Get
                Return If(_data.Initials, String.Empty)
            End Get
        End Property

        Public ReadOnly Property Email As String Implements IEdmUser10.Email
            Get
                Return If(_data.Email, String.Empty)
            End Get
        End Property

        Public ReadOnly Property UserData As String Implements IEdmUser10.UserData
            Get
                Return If(_data.Data, String.Empty)
            End Get
        End Property
    End Class

    Friend Class EdmWorkflowObject
        Inherits EdmObjectBase
        Implements IEdmWorkflow6

        Private ReadOnly _data As WorkflowData

        Friend Sub New(owner As EdmVault5, data As WorkflowData)
            MyBase.New(owner)
            _data = data
        End Sub

        Public Overrides ReadOnly Property ID As Integer
            Get
                Return _data.Id
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                Return _data.Name
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType As EdmObjectType
            Get
                Return EdmObjectType.EdmObject_Workflow
            End Get
        End Property

        Public Function GetFirstStatePosition() As IEdmPos5 Implements IEdmWorkflow5.GetFirstStatePosition
            Return New EdmPos(_data.States.Select(Function(s) CObj(New EdmStateObject(Owner, s))).ToList())
        End Function

        Public Function GetNextState(poPos As IEdmPos5) As IEdmState5 Implements IEdmWorkflow5.GetNextState
            Return CType(EdmPos.TakeNext(poPos), IEdmState5)
        End Function

        Public Function GetFirstTransitionPosition() As IEdmPos5 Implements IEdmWorkflow5.GetFirstTransitionPosition
            Return New EdmPos(_data.Transitions.Select(Function(t) CObj(New EdmTransitionObject(Owner, t))).ToList())
        End Function

        Public Function GetNextTransition(poPos As IEdmPos5) As IEdmTransition5 Implements IEdmWorkflow5.GetNextTransition
            Return CType(EdmPos.TakeNext(poPos), IEdmTransition5)
        End Function
    End Class

    Friend Class EdmStateObject
        Inherits EdmObjectBase
        Implements IEdmState7

        Private ReadOnly _data As StateData

        Friend Sub New(owner As EdmVault5, data As StateData)
            MyBase.New(owner)
            _data = data
        End Sub

        Public Overrides ReadOnly Property ID As Integer
            Get
                Return _data.Id
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                Return _data.Name
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType As EdmObjectType
            Get
                Return EdmObjectType.EdmObject_State
            End Get
        End Property

        Public ReadOnly Property WorkflowID As Integer Implements IEdmState5.WorkflowID
            Get
                Return _data.WorkflowId
            End Get
        End Property

        Public Function GetFirstTransitionPosition(Optional bOnlyOutgoing As Boolean = False) As IEdmPos5 Implements IEdmState5.GetFirstTransitionPosition
            Dim transitions = Store.Workflows.SelectMany(Function(w) w.Transitions).
                Where(Function(t) t.FromId = _data.Id OrElse (Not bOnlyOutgoing AndAlso t.ToId = _data.Id))
            Return New EdmPos(transitions.Select(Function(t) CObj(New EdmTransitionObject(Owner, t))).ToList())
        End Function

        Public Function GetNextTransition(poPos As IEdmPos5) As IEdmTransition5 Implements IEdmState5.GetNextTransition
            Return CType(EdmPos.TakeNext(poPos), IEdmTransition5)
        End Function

        Public Function GetFirstFilePosition() As IEdmPos5 Implements IEdmState5.GetFirstFilePosition
            Return New EdmPos(Store.Files.Where(Function(f) f.StateId = _data.Id).Select(Function(f) CObj(New EdmFileObject(Owner, f))).ToList())
        End Function

        Public Function GetNextFile(poPos As IEdmPos5) As IEdmFile5 Implements IEdmState5.GetNextFile
            Return CType(EdmPos.TakeNext(poPos), IEdmFile5)
        End Function
    End Class

    Friend Class EdmTransitionObject
        Inherits EdmObjectBase
        Implements IEdmTransition9

        Private ReadOnly _data As TransitionData

        Friend Sub New(owner As EdmVault5, data As TransitionData)
            MyBase.New(owner)
            _data = data
        End Sub

        Public Overrides ReadOnly Property ID As Integer
            Get
                Return _data.Id
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                Return _data.Name
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType As EdmObjectType
            Get
                Return EdmObjectType.EdmObject_Transition
            End Get
        End Property

        Public ReadOnly Property WorkflowID As Integer Implements IEdmTransition5.WorkflowID
            Get
                Return _data.WorkflowId
            End Get
        End Property

        Public ReadOnly Property FromState As IEdmState5 Implements IEdmTransition5.FromState
            Get
                Dim state = Store.FindState(_data.FromId)
                Return If(state Is Nothing, Nothing, New EdmStateObject(Owner, state))
            End Get
        End Property

        Public ReadOnly Property ToState As IEdmState5 Implements IEdmTransition5.ToState
            Get
                Dim state = Store.FindState(_data.ToId)
                Return If(state Is Nothing, Nothing, New EdmStateObject(Owner, state))
            End Get
        End Property
    End Class

#End Region

End Namespace
