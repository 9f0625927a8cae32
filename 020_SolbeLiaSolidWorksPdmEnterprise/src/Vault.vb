Imports System.IO
Imports EPDM.Interop.epdm
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.ObveVik.Activities.Api

''' <summary>
''' One vault, reached through its local view. The vault object is made here and logged in by
''' Login, LoginAuto or LoginWindows; files, folders, variables and users are handed out wrapped.
''' A path that does not start with the view's root is taken as relative to it.
''' </summary>
<CLSCompliant(False)>
Public Class Vault
    Implements IVault

    Private ReadOnly _name As String
    Private ReadOnly _vault As IEdmVault15

    Public Sub New(vaultName As String)
        _name = vaultName
        _vault = New EdmVault5()
    End Sub

    Public ReadOnly Property Vault15 As IEdmVault15
        Get
            Return _vault
        End Get
    End Property

    Public ReadOnly Property Name As String Implements IVault.Name
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property RootFolderPath As String Implements IVault.RootFolderPath
        Get
            Return _vault.RootFolderPath
        End Get
    End Property

#Region "Login"

    Public Sub Login(userName As String, password As String)
        _vault.Login(userName, password, _name)
    End Sub

    Public Sub LoginAuto()
        If Not _vault.IsLoggedIn Then _vault.LoginAuto(_name, 0)
    End Sub

    Public Sub LoginWindows(userName As String, password As String)
        _vault.Login(userName, password, _name)
    End Sub

    Public Function LoggedInUser() As User
        Return New User(CType(_vault, IEdmUserMgr5).GetLoggedInUser(), Me)
    End Function

    Public Function GetUser(id As Integer) As User
        Return New User(CType(_vault, IEdmUserMgr5).GetUser(id), Me)
    End Function

#End Region

#Region "Utilities, variables and workflows"

    Public Function CreateUtility(Of T)(utility As EdmUtility) As T
        Return CType(_vault.CreateUtility(utility), T)
    End Function

    Public Function GetVariable(name As String) As Variable
        Dim variable = CreateUtility(Of IEdmVariableMgr5)(EdmUtility.EdmUtil_VariableMgr).GetVariable(name)
        Return If(variable Is Nothing, Nothing, New Variable(variable, Me))
    End Function

    Public Function GetVariable(id As Integer) As Variable
        Dim variable = CreateUtility(Of IEdmVariableMgr5)(EdmUtility.EdmUtil_VariableMgr).GetVariable(id)
        Return If(variable Is Nothing, Nothing, New Variable(variable, Me))
    End Function

    Public ReadOnly Property Variables As IEnumerable(Of Variable)
        Get
            Dim result As New List(Of Variable)
            Dim manager = CreateUtility(Of IEdmVariableMgr5)(EdmUtility.EdmUtil_VariableMgr)
            Dim pos = manager.GetFirstVariablePosition()
            While Not pos.IsNull
                result.Add(New Variable(manager.GetNextVariable(pos), Me))
            End While
            Return result
        End Get
    End Property

    Public Function GetWorkflow(id As Integer) As Workflow
        Return New Workflow(_vault.GetObject(EdmObjectType.EdmObject_Workflow, id), Me)
    End Function

    ''' <summary>
    ''' Takes the next value of the named serial number generator.
    ''' </summary>
    Public Function GetNextNumber(serialNumberName As String) As String
        Dim utility = CreateUtility(Of IEdmSerNoGen7)(EdmUtility.EdmUtil_SerNo)
        Return utility.AllocSerNoValue(serialNumberName, 0, String.Empty, 0, 0, 0, 0).Value
    End Function

    ''' <summary>
    ''' Writes each entry's values to its file in its configurations, all in one batch.
    ''' </summary>
    Public Sub BatchUpdateVariables(data As IEnumerable(Of IEpdmBatchUpdateData))
        Dim batch = CreateUtility(Of IEdmBatchUpdate2)(EdmUtility.EdmUtil_BatchUpdate)
        For Each entry In data
            For Each pair In entry.VariableValues
                Dim variable = GetVariable(pair.Variable.Name)
                If variable Is Nothing Then Throw New VariableNotFoundException(pair.Variable.Name)
                For Each configuration In entry.Configurations
                    batch.SetVar(entry.File.Id, variable.Id, pair.Value, configuration.Name, 0)
                Next
            Next
        Next
        Dim errors As EdmBatchError2() = Nothing
        If batch.CommitUpdate(errors, Nothing) > 0 Then
            Dim message As New System.Text.StringBuilder("Failed to batch update variables.")
            For Each e In errors
                Dim errorName As String = String.Empty
                Dim errorDescription As String = String.Empty
                _vault.GetErrorString(e.mlErrorCode, errorName, errorDescription)
                message.AppendLine().Append($"{e.mlFileID}: {errorName}: {errorDescription}")
            Next
            Throw New EpdmException(message.ToString())
        End If
    End Sub

#End Region

#Region "Folders"

    Private Function ToLocalPath(path As String) As String
        If path.StartsWith(RootFolderPath, StringComparison.OrdinalIgnoreCase) Then Return path
        Return IO.Path.Combine(RootFolderPath, path.TrimStart(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar))
    End Function

    Public Function GetFolder(id As Integer) As Folder
        Return New Folder(_vault.GetObject(EdmObjectType.EdmObject_Folder, id), Me)
    End Function

    Public Function GetFolder(path As String) As Folder
        Dim folder = _vault.GetFolderFromPath(ToLocalPath(path).TrimEnd(IO.Path.DirectorySeparatorChar))
        Return If(folder Is Nothing, Nothing, New Folder(folder, Me))
    End Function

    Private Function IVault_GetFolder(localPath As String) As IVaultFolder Implements IVault.GetFolder
        Return GetFolder(localPath)
    End Function

    ''' <summary>
    ''' Creates each missing folder of the path below the root and returns the last one.
    ''' </summary>
    Public Function AddFolder(path As String) As Folder
        Dim relative = ToLocalPath(path).Substring(RootFolderPath.Length)
        Dim folder As IEdmFolder5 = _vault.RootFolder
        For Each part In relative.Split(New Char() {IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar}, StringSplitOptions.RemoveEmptyEntries)
            folder = If(folder.GetSubFolder(part), folder.AddFolder(0, part))
        Next
        Return New Folder(folder, Me)
    End Function

    Public Function AddOrGetFolder(localPath As String) As IVaultFolder Implements IVault.AddOrGetFolder
        Return AddFolder(localPath)
    End Function

    Public Sub BatchAddFolders(folders As IEnumerable(Of String)) Implements IVault.BatchAddFolders
        For Each path In folders
            AddFolder(path)
        Next
    End Sub

#End Region

#Region "Files"

    Public Function GetFile(path As String) As File
        Return GetFile(path, 0)
    End Function

    ''' <summary>
    ''' The latest version of the file at a local path of the vault view.
    ''' </summary>
    Public Function GetLocalVaultFile(localPath As String) As File
        Return GetFile(localPath)
    End Function

    ''' <summary>
    ''' Throws FileNotFoundException when the vault holds no file at the path.
    ''' </summary>
    Public Function GetFile(path As String, version As Integer) As File
        Dim folder As IEdmFolder5 = Nothing
        Dim file = _vault.GetFileFromPath(ToLocalPath(path), folder)
        If file Is Nothing Then Throw New FileNotFoundException(String.Format("File not found in vault {0}: {1}", _name, path), path)
        Return New File(file, version, folder.ID, Me)
    End Function

    Public Function GetFile(id As Integer, version As Integer) As File
        Return New File(_vault.GetObject(EdmObjectType.EdmObject_File, id), version, Me)
    End Function

    Public Function GetFile(id As Integer, version As Integer, parentFolderId As Integer) As File
        Return New File(_vault.GetObject(EdmObjectType.EdmObject_File, id), version, parentFolderId, Me)
    End Function

    Private Function IVault_GetFile(localPath As String) As IEpdmFile Implements IVault.GetFile
        Return GetFile(localPath)
    End Function

    Public Function CreateFileGetSpecification() As IFileGetSpecification Implements IVault.CreateFileGetSpecification
        Return New FileGetSpecification()
    End Function

    ''' <summary>
    ''' Adds the source file to the vault at pdmPath (its folder is created when missing).
    ''' </summary>
    Public Sub AddFile(sourcePath As String, pdmPath As String)
        Dim target = ToLocalPath(pdmPath)
        AddFolder(IO.Path.GetDirectoryName(target)).Reference.AddFile(0, sourcePath, IO.Path.GetFileName(target))
    End Sub

    ''' <summary>
    ''' As AddFile, but the vault must not hold a file at pdmPath yet.
    ''' </summary>
    Public Sub AddNewFile(sourcePath As String, pdmPath As String)
        Dim folder As IEdmFolder5 = Nothing
        If _vault.GetFileFromPath(ToLocalPath(pdmPath), folder) IsNot Nothing Then Throw New PdmAddFileFailedException()
        AddFile(sourcePath, pdmPath)
    End Sub

    ''' <summary>
    ''' Adds the files of the source folder that match the filters (all when there are none) to the
    ''' vault folder, and with includeSubfolders the subfolders' files to the same subfolders.
    ''' </summary>
    Public Sub AddFiles(sourcePath As String, pdmPath As String, includeSubfolders As Boolean, filters As IEnumerable(Of String))
        Dim patterns = If(filters Is Nothing OrElse Not filters.Any(), New String() {"*"}, filters.ToArray())
        Dim files = patterns.SelectMany(Function(p) Directory.GetFiles(sourcePath, p, SearchOption.TopDirectoryOnly)).Distinct().ToList()
        If files.Count > 0 Then AddFolder(pdmPath).AddFiles(files)
        If includeSubfolders Then
            For Each subFolder In Directory.GetDirectories(sourcePath)
                AddFiles(subFolder, IO.Path.Combine(ToLocalPath(pdmPath), IO.Path.GetFileName(subFolder)), True, filters)
            Next
        End If
    End Sub

    Public Sub BatchAddFiles(files As IEnumerable(Of BatchAddFileInfo)) Implements IVault.BatchAddFiles
        For Each info In files
            AddFile(info.SourcePath, info.TargetPath)
        Next
    End Sub

    Private Iterator Function FilesOf(path As String, includeSubfolders As Boolean) As IEnumerable(Of File)
        Dim folder = GetFolder(path)
        If folder Is Nothing Then Return
        Dim pending As New Queue(Of Folder)
        pending.Enqueue(folder)
        While pending.Count > 0
            Dim current = pending.Dequeue()
            For Each f In current.Files
                Yield f
            Next
            If includeSubfolders Then
                For Each subFolder In current.Folders
                    pending.Enqueue(subFolder)
                Next
            End If
        End While
    End Function

    Public Sub LockFiles(path As String, includeSubfolders As Boolean)
        For Each f In FilesOf(path, includeSubfolders)
            f.Lock()
        Next
    End Sub

    Public Sub UnlockFiles(path As String, includeSubfolders As Boolean, comment As String)
        For Each f In FilesOf(path, includeSubfolders)
            If f.IsLockedByMeOnThisWorkstation Then f.Unlock(comment)
        Next
    End Sub

#End Region

#Region "Bills of materials"

    ''' <summary>
    ''' One BomRow per row of the view: its level, path and file name, and one variable and raw value
    ''' per column, named by the column's caption. The position column, when named, gives ItemNumber.
    ''' </summary>
    Public Function ConvertBomViewToEpdmBom(view As IEdmBomView, positionColumnName As String) As EpdmBom
        Dim bom As New EpdmBom()
        Dim columns As EdmBomColumn() = Nothing
        Dim rows As Object() = Nothing
        view.GetColumns(columns)
        view.GetRows(rows)
        bom.ColumnNames.AddRange(columns.Select(Function(c) c.mbsCaption))
        Dim rowNumber = 0
        For Each cell As IEdmBomCell In rows
            rowNumber += 1
            Dim row As New BomRow With {.RowNumber = rowNumber, .Level = cell.GetTreeLevel(), .FilePath = cell.GetPathName()}
            row.Name = IO.Path.GetFileName(row.FilePath)
            For Each column In columns
                Dim value As Object = Nothing
                Dim computedValue As Object = Nothing
                Dim configuration As String = Nothing
                Dim isReadOnly As Boolean
                cell.GetVar(column.mlVariableID, 0, value, computedValue, configuration, isReadOnly)
                row.RawValues(column.mbsCaption) = value
                row.AddVariable(column.mbsCaption, value)
                If String.Equals(column.mbsCaption, positionColumnName, StringComparison.InvariantCultureIgnoreCase) Then row.ItemNumber = CStr(value)
            Next
            bom.Rows.Add(row)
        Next
        Return bom
    End Function

#End Region

End Class
