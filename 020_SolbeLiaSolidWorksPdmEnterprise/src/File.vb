' Wraps one vault file object and keeps three pieces of cached state: a version (0 means follow
' the vault's latest), the parent folder, and a snapshot of variable values. Every constructor
' ends in Init, which resolves the parent folder before loading variables, because the variable
' read needs that folder's id; Update runs Init again. Reads through GetVariableValue use only the
' snapshot, while the SetVariable and batch methods write to the vault and leave the snapshot
' unchanged until Update is called. The class also handles locking, local copies, references,
' configurations and computed or derived BOMs.
#Region "Imports"

Imports System.IO
Imports System.Text

Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad
Imports EPDM.Interop.epdm

#End Region

''' <summary>
''' Class that represents an EDM file
''' </summary>
<CLSCompliant(False)>
Public Class File
    Inherits EpdmObject
    Implements IEpdmFile
    Implements IFile

    ''' <summary>
    ''' Zero means no pinned version, so Version reports LatestVersion on every read; any other
    ''' value pins the object to that version.
    ''' </summary>
    Dim _version As Integer = 0
    ''' <summary>
    ''' Kept after Init so both Update overloads can resolve the same folder again.
    ''' </summary>
    Dim _parentFolderId As Integer = 0

    ''' <summary>
    ''' Set only by UpdateParentFolder. LocalPath, Lock, LocalVersion, LocalRevision and the
    ''' reference tree all pass its Id to the API, so construction fails rather than leave it empty.
    ''' </summary>
    Dim _parentFolder As Folder
    ''' <summary>
    ''' Snapshot filled by UpdateVariableValues during Init; writes made through this class do not
    ''' refresh it.
    ''' </summary>
    Dim _versionVariables As New VersionVariables()

    Public ReadOnly Property Version As Integer Implements IEpdmFile.Version
        Get
            ' With version 0 the value is read live: a file whose vault current version is 7
            ' reports 7, then 8 after a new check-in, without calling Update.
            If _version = 0 Then
                Return Me.LatestVersion
            Else
                Return _version
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets this file's version history
    ''' </summary>
    Public ReadOnly Property VersionHistory As IEnumerable(Of FileVersion)
        Get
            Dim result As New List(Of FileVersion)
            ' The cast needs the wrapped file to also implement IEdmEnumeratorVersion5, otherwise
            ' DirectCast throws InvalidCastException.
            Dim ev5 = DirectCast(Me.Reference, IEdmEnumeratorVersion5)
            Dim pos = ev5.GetFirstVersionPosition()
            While Not pos.IsNull
                ' GetNextVersion advances pos, and the loop ends when the position becomes null. A
                ' new list is built, calling the API, on every read of this property.
                Dim v5 = ev5.GetNextVersion(pos)

                ' Create version object from IEdmVersion5
                Dim fv = New FileVersion(v5, Me)
                result.Add(fv)
            End While

            Return result
        End Get
    End Property

    Public ReadOnly Property ParentFolder As Folder
        Get
            Return Me._parentFolder
        End Get
    End Property

    ''' <summary>
    ''' Get's the file's local path
    ''' </summary>
    Public ReadOnly Property LocalPath As String Implements IFile.LocalPath, IEpdmFile.LocalPath
        Get
            ' The local path is asked for per folder, so it follows whichever folder was resolved
            ' at Init.
            Return Me.Reference.GetLocalPath(Me.ParentFolder.Id)
        End Get
    End Property

    ''' <summary>
    ''' Initializes a new instance of the <see cref="File" /> class.
    ''' </summary>
    ''' <param name="file">The file.</param>
    ''' <param name="vault">The vault.</param>
    Public Sub New(file As IEdmFile11, vault As Vault)
        ' Version 0 makes the object follow the latest version.
        Me.New(file, 0, vault)
    End Sub

    ''' <summary>
    ''' Creates a new file object
    ''' </summary>
    ''' <param name="file">The file interface</param>
    ''' <param name="version">The version</param>
    ''' <param name="vault">Reference to the vault that own the file object.</param>
    Public Sub New(file As IEdmFile11, version As Integer, vault As Vault)
        ' The base constructor must run first so Reference and Vault are set before
        ' GetParentFolders uses them.
        MyBase.New(file, vault)

        ' Takes the first folder the API enumerates; when the file sits in several folders, the
        ' order the API returns decides which one is used.
        Dim firstFolder = GetParentFolders().FirstOrDefault

        If firstFolder Is Nothing Then
            ' With no folder the constructor throws, so no instance exists without a parent folder
            ' id.
            Throw New EpdmException(String.Format("Could not get parent folder id for file: {0}", file.Name))
        End If

        Call Me.Init(version, firstFolder.Id)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="File" /> class.
    ''' </summary>
    ''' <param name="file">The file.</param>
    ''' <param name="version">The version of the file</param>
    ''' <param name="parentFolderId">The parent folder id.</param>
    ''' <param name="vault">The vault.</param>
    Public Sub New(file As IEdmFile11, version As Integer, parentFolderId As Integer, vault As Vault)

        MyBase.New(file, vault)

        ' Skips folder enumeration and uses the caller's folder id. GetReferencedFiles uses this
        ' overload with the folder the reference tree reports for each child.
        Call Me.Init(version, parentFolderId)

    End Sub

    Private Sub Init(version As Integer, parentFolderId As Integer)

        ' Both fields are set before the two updates below, which read them through
        ' _parentFolderId and Me.Version.
        _version = version
        _parentFolderId = parentFolderId

        ' Must run before UpdateVariableValues, which reads _parentFolder.Id; swapping the two
        ' would dereference Nothing on first construction.
        Me.UpdateParentFolder()

        Me.UpdateVariableValues()
    End Sub

    ''' <summary>
    ''' Re-Initializes this object to get latest version and possibly update parent folder. This
    ''' method does not update any object owned by the vault.
    ''' </summary>
    Public Sub Update() Implements IEpdmFile.Update
        ' Keeps the current _version, so a pinned version stays pinned and an unpinned one picks
        ' up the latest on the next Version read.
        Call Init(_version, _parentFolderId)
    End Sub

    ''' <summary>
    ''' Re-initializes this object to a specific version without updating any object owned by the vault.
    ''' </summary>
    ''' <param name="newVersion">Version</param>
    Public Sub Update(newVersion As Integer) Implements IEpdmFile.Update
        ' Passing 0 unpins the object so it follows the latest version again.
        Call Init(newVersion, _parentFolderId)
    End Sub

    Private Sub UpdateParentFolder()

        ' Cleared first, so a failed lookup leaves no folder from an earlier Init behind.
        _parentFolder = Nothing

        Dim vaultFolder = Me.Vault.GetFolder(_parentFolderId)
        If vaultFolder Is Nothing Then
            ' Same exception type and message as the constructor uses when no folder is
            ' enumerated.
            Throw New EpdmException(String.Format("Could not get parent folder id for file: {0}", Me.Name))
        End If

        _parentFolder = vaultFolder

    End Sub

    ''' <summary>
    ''' Get the associated IEdmFile11 instance
    ''' </summary>
    ''' <returns>The associated IEdmFile11 instance</returns>
    Public Overloads ReadOnly Property Reference As IEdmFile11
        Get
            ' Overloads hides the base property and narrows it to IEdmFile11, the type the rest of
            ' this class calls into.
            Return DirectCast(MyBase.Reference, IEdmFile11)
        End Get
    End Property

    Public ReadOnly Property CurrentState As IEpdmState Implements IEpdmFile.CurrentState
        Get
            ' Each read wraps the state the API reports at that moment in a new State object;
            ' nothing is cached.
            Return New State(DirectCast(Me.Reference.CurrentState, IEdmState7), MyBase.Vault)
        End Get
    End Property

    Public ReadOnly Property SupportsConfigurations As Boolean
        Get
            ' Or evaluates all three name checks; the result is true for names ending in .SLDASM,
            ' .SLDPRT or .SLDDRW in any letter case.
            Return Me.IsAssembly Or Me.IsPart Or Me.IsDrawing
        End Get
    End Property

    ''' <summary>
    ''' Gets references for a file
    ''' </summary>
    ''' <param name="topLevelOnly">A value indicating whether to include top level references only.</param>
    ''' <returns>A list of all the references for this file.</returns>
    Public Function GetReferencedFiles(topLevelOnly As Boolean) As IEnumerable(Of File)
        Dim result As New List(Of File)()

        Dim argUseVersionBom As Boolean = True
        Dim argConfiguration As String = String.Empty
        Dim argIncludeRefs As Boolean = True
        Dim argIncludeFileAddedViaRefOption As Boolean = True
        ' These arguments are passed unchanged to GetFirstChildPosition4 below; the static
        ' reference flag and the version BOM option decide which children the tree yields.
        Dim argRefFlags = EdmRefFlags.EdmRef_Static
        Dim argVariableName As String = String.Empty

        Dim ver As Integer = Me.Version

        ' The tree is built for this file's resolved folder and its Version, pinned or latest.
        Dim ref = DirectCast(Me.Reference.GetReferenceTree(Me.ParentFolder.Id, Me.Version), IEdmReference10)

        Dim pos = ref.GetFirstChildPosition4(argConfiguration, argIncludeRefs, argUseVersionBom, argIncludeFileAddedViaRefOption, argRefFlags, argVariableName, ver)
        ' Walks the children under the tree root by position until the cursor becomes null.
        While Not pos.IsNull
            Dim ref5 = ref.GetNextChild(pos)

            ' Each child uses the four-argument constructor with the referenced version and
            ' folder, so it is pinned to that version; every child also loads its own variable
            ' snapshot in Init, one variable read per reference.
            Dim reffile = New File(ref5.File, ref5.VersionRef, ref5.FolderID, Me.Vault)

            result.Add(reffile)
        End While

        Return result
    End Function

    Public ReadOnly Property Configurations As IEnumerable(Of IEpdmConfiguration) Implements IEpdmFile.Configurations
        Get
            Dim result As New List(Of Configuration)()

            ' Configuration names come from the version this object reports, so a pinned file
            ' lists the configurations of that version.
            Dim list = Me.Reference.GetConfigurations(Me.Version)

            Dim pos = list.GetHeadPosition()
            While Not pos.IsNull
                Dim configName = list.GetNext(pos)
                ' Each Configuration holds only its name, which the batch update methods pass to
                ' SetVar.
                result.Add(New Configuration(configName))
            End While

            Return result
        End Get
    End Property

    ''' <summary>
    ''' Gets a value indicating whether this instance is assembly.
    ''' </summary>
    ''' <value><c>true</c> if this instance is assembly; otherwise, <c>false</c>.</value>
    Public ReadOnly Property IsAssembly As Boolean Implements IEpdmFile.IsAssembly
        Get
            ' ToUpper makes the match case-insensitive, e.g. "Bracket.sldasm" counts as an
            ' assembly.
            Return Me.Reference.Name.ToUpper.EndsWith(".SLDASM")
        End Get
    End Property

    ''' <summary>
    ''' Gets a value indicating whether this instance is part.
    ''' </summary>
    ''' <value><c>true</c> if this instance is part; otherwise, <c>false</c>.</value>
    Public ReadOnly Property IsPart As Boolean Implements IEpdmFile.IsPart
        Get
            Return Me.Reference.Name.ToUpper.EndsWith(".SLDPRT")
        End Get
    End Property

    ''' <summary>
    ''' Is drawing?
    ''' </summary>
    ''' <value><c>true</c> if this instance is drawing; otherwise, <c>false</c>.</value>
    Public ReadOnly Property IsDrawing As Boolean Implements IEpdmFile.IsDrawing
        Get
            Return Me.Reference.Name.ToUpper.EndsWith(".SLDDRW")
        End Get
    End Property

    ''' <summary>
    ''' Returns a value that indicates whether this file object is locked. To check if this file is
    ''' locked, use the IsLockedByMeOnThisWorkstation property.
    ''' </summary>
    Public ReadOnly Property IsLocked As Boolean
        Get
            ' Reports a lock held by any user on any computer, as the API gives it.
            Return Me.Reference.IsLocked
        End Get
    End Property

    ''' <summary>
    ''' Returns a value that indicates whether this file is locked by ME.
    ''' </summary>
    Public ReadOnly Property IsLockedByMeOnThisWorkstation As Boolean
        Get

            ' All three tests must pass: locked, by the logged-in user's id, and on a computer
            ' whose name equals this machine's name.
            If Me.Reference.IsLocked = False Then
                Return False
            End If

            If Me.Reference.LockedByUser.ID <> Vault.LoggedInUser.Id Then
                Return False
            End If

            ' Example: a file locked by the same user on another computer returns False here while
            ' IsLocked returns True.
            Return Me.Reference.LockedOnComputer = System.Environment.MachineName
        End Get
    End Property

    Public Sub Lock()
        If Not Me.IsLocked Then
            ' Locks in the resolved parent folder. If anyone already holds the lock, nothing
            ' happens and no error is raised.
            Me.Reference.LockFile(Me.ParentFolder.Id, 0, 0)
        End If
    End Sub

    Public Sub Unlock()
        If Me.IsLocked Then
            ' Checks in with an empty comment and no flags; does nothing when the file is not
            ' locked.
            Me.Reference.UnlockFile(0, String.Empty, 0, Nothing)
        End If
    End Sub

    Public Sub Unlock(comment As String)
        If Me.IsLocked Then
            ' Same as Unlock() but passes the caller's comment to the check-in.
            Me.Reference.UnlockFile(0, comment, 0, Nothing)
        End If
    End Sub

    Public Sub Unlock(comment As String, flags As Integer)
        If Me.IsLocked Then
            ' The caller's flags go straight to UnlockFile.
            Me.Reference.UnlockFile(0, comment, flags, Nothing)
        End If
    End Sub

    Public Sub Revert()
        If Me.IsLocked Then
            ' Undoes the checkout instead of checking in; does nothing when the file is not
            ' locked.
            Me.Reference.UndoLockFile(0, True)
        End If
    End Sub

    Public ReadOnly Property Name As String Implements IFile.Name
        Get
            Return Me.Reference.Name
        End Get
    End Property

    Public Sub GetLatestVersion(spec As FileGetSpecification) Implements IFile.GetLatestVersion
        ' Version 0 goes to GetVersionCopy, which passes it to GetFileCopy as the version to
        ' fetch.
        Call Me.GetVersionCopy(0, spec)
    End Sub

    Public Function GetParentFolders() As IEnumerable(Of Folder)
        Dim result As New List(Of Folder)()

        Dim pos = Me.Reference.GetFirstFolderPosition()
        ' Walks every folder the file belongs to; the constructor keeps only the first one.
        While Not pos.IsNull

            Dim folder5 = Me.Reference.GetNextFolder(pos)

            ' One Folder per parent folder, in the order the API returns them.
            Dim folderObject = New Folder(folder5, Me.Vault)
            result.Add(folderObject)
        End While

        Return result
    End Function

    Public ReadOnly Property Variables As VersionVariables
        Get
            ' Returns the snapshot from the last Init, which is stale after any write made through
            ' this class.
            Return _versionVariables
        End Get
    End Property

    Private Sub UpdateVariableValues()
        Try
            ' Cleared before the read, so if the read returns Nothing the property still holds an
            ' empty collection rather than old values.
            _versionVariables.Clear()
            ' Reads the variables of the resolved folder at the reported Version, so an unpinned
            ' file loads its latest version's values.
            Dim variableValues = Me.GetVariableValues(_parentFolder.Id, Me.Version)
            If variableValues IsNot Nothing Then
                _versionVariables = variableValues
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Function CreateBatchUpdateDataForAllConfigurations() As IEpdmBatchUpdateData
        ' Fills in the file and every configuration name of its current Version; no variable
        ' values are set here.
        Dim updateData As New BatchUpdateData()

        updateData.File = Me
        For Each config In Me.Configurations
            updateData.Configurations.Add(config)
        Next

        Return updateData
    End Function

    Public Sub BatchUpdateVariableValuesToAllConfigurations(variableValues As Dictionary(Of String, String))

        ' Setup for batch update
        Dim batchUtil As IEdmBatchUpdate2 = Me.Vault.CreateUtility(Of IEdmBatchUpdate2)(EdmUtility.EdmUtil_BatchUpdate)
        ' Configurations is read once here so the list is built a single time for all variables.
        Dim configs = Me.Configurations
        For Each variableName In variableValues.Keys
            ' Each name is resolved to a vault variable so SetVar receives its id.
            Dim vaultVariable = Me.Vault.GetVariable(variableName)
            For Each config In configs
                ' One queued update per variable and configuration pair: two variables and three
                ' configurations queue six updates, all sent by the single commit below.
                batchUtil.SetVar(Me.Id, vaultVariable.Id, variableValues(variableName), config.Name, 0)
            Next
        Next

        Dim errors As EdmBatchError2() = Nothing
        ' A positive return from CommitUpdate is treated as failure, and errors then holds one
        ' entry per failed item.
        If batchUtil.CommitUpdate(errors, Nothing) > 0 Then
            ' Yeah Batch Failed!
            Dim errorMsg As New System.Text.StringBuilder()
            errorMsg.AppendLine($"Failed to batch update variables for file: {Me.Name}")
            For Each ebe2 In errors
                Dim errorCode As String = String.Empty
                Dim errorDescription As String = String.Empty
                ' Turns each numeric error code into a code name and a description for the
                ' message.
                Me.Vault.Vault15.GetErrorString(ebe2.mlErrorCode, errorCode, errorDescription)
                errorMsg.AppendLine($"{errorCode}: {errorDescription}")
            Next
            ' All item errors are joined into one exception; the cached Variables snapshot is not
            ' refreshed on either path.
            Throw New EpdmException(errorMsg.ToString())
        End If
    End Sub

    Public Function GetVariableValues(parentFolderId As Integer, version As Integer) As VersionVariables

        Dim result As New VersionVariables()

        ' The enumerator is asked with an empty argument here; SetVariableValue opens it the same
        ' way.
        Dim ev9 As IEdmEnumeratorVariable9 = Me.Reference.GetEnumeratorVariable("")
        Dim VarData() As Object = Nothing
        Dim ConfigData() As String = Nothing
        Dim argVarData = New EdmGetVarData()

        Dim parentFolders = Me.GetParentFolders()
        Dim firstParentFolder = parentFolders.FirstOrDefault()

        ' Fills VarData with one value object per variable and ConfigData with the configuration
        ' names for this version and folder.
        ev9.GetVersionVars(version, parentFolderId, VarData, ConfigData, argVarData)
        ' Builds the cross product: every variable is read in every configuration, so 4 variables
        ' and 2 configurations give 8 entries.
        For Each vardat In VarData
            For Each configstr In ConfigData
                Dim val9 As IEdmVariableValue6 = CType(vardat, IEdmVariableValue6)

                ' The value is stored as text, so numbers and dates come back as their ToString
                ' form.
                Dim strval As String = val9.GetValue(configstr).ToString()
                Dim newValue As New VariableValue()

                newValue.Configuration = configstr
                newValue.Value = strval
                newValue.VariableName = val9.VariableName
                newValue.VariableId = val9.VariableID
                ' Each entry records the requested version, not the file's live latest version.
                newValue.Version = version
                result.Add(newValue)
            Next
        Next

        Return result
    End Function

    Public Sub SetVariableValue(variable As Variable, value As Object)
        ' The default configuration is ModelConfiguration, "@" for model and drawing files and an
        ' empty string otherwise.
        SetVariableValue(variable, value, ModelConfiguration)
    End Sub

    Public Sub SetVariableValue(variable As Variable, value As Object, configuration As String)
        Dim ev5 As IEdmEnumeratorVariable5 = Me.Reference.GetEnumeratorVariable(String.Empty)
        Dim key As String = variable.Name
        ' Writes straight through the enumerator, not a batch; the Variables snapshot keeps the
        ' old value until Update runs.
        ev5.SetVar(variable.Name, configuration, value, False)
    End Sub

    Public Sub SetVariableValueToAllConfigurations(variable As Variable, value As Object)
        ' Targets the configurations of the current Version.
        SetVariableValueToSpecificConfigurations(variable, value, Me.Configurations)
    End Sub

    Public Sub SetVariableValueToSpecificConfigurations(variable As Variable, value As Object, configurations As IEnumerable(Of IEpdmConfiguration))

        Dim batchUtility As IEdmBatchUpdate2 = Me.Vault.CreateUtility(Of IEdmBatchUpdate2)(EdmUtility.EdmUtil_BatchUpdate)
        For Each config In configurations
            ' Queues one update per configuration, all for the same variable id and value.
            batchUtility.SetVar(Me.Id, variable.Id, value, config.Name, 0)
        Next

        Dim results() As EdmBatchError2 = Nothing
        ' Same failure handling as the other batch methods: a positive count raises one
        ' EpdmException listing every error.
        If batchUtility.CommitUpdate(results, Nothing) > 0 Then
            ' Oops! Batch failed 
            Dim errorMsg As New System.Text.StringBuilder()
            errorMsg.AppendLine($"Failed to batch update variables for file: {Me.Name}")
            For Each ebe2 In results
                Dim errorCode As String = String.Empty
                Dim errorDescription As String = String.Empty
                Me.Vault.Vault15.GetErrorString(ebe2.mlErrorCode, errorCode, errorDescription)
                errorMsg.AppendLine($"{errorCode}: {errorDescription}")
            Next
            Throw New EpdmException(errorMsg.ToString())
        End If

    End Sub

    Public Sub SetVariableValuesToAllConfigurations(variables As IEnumerable(Of VariableValueInfo))
        ' Targets every configuration of the current Version.
        SetVariableValuesToSpecificConfigurations(variables, Me.Configurations)
    End Sub

    Public Sub SetVariableValuesToSpecificConfigurations(variables As IEnumerable(Of VariableValueInfo), configurations As IEnumerable(Of IEpdmConfiguration))

        Dim batchUpdate As IEdmBatchUpdate2 = Me.Vault.CreateUtility(Of IEdmBatchUpdate2)(EdmUtility.EdmUtil_BatchUpdate)
        For Each variableInfo In variables
            For Each config In configurations
                ' Queues variables times configurations updates, e.g. 3 variables and 2
                ' configurations queue 6, committed together below.
                batchUpdate.SetVar(Me.Id, variableInfo.Variable.Id, variableInfo.Value, config.Name, 0)
            Next
        Next

        ' Commit updates
        Dim results() As EdmBatchError2 = Nothing
        ' A positive return is treated as failure; results then holds the per-item errors turned
        ' into message lines.
        If batchUpdate.CommitUpdate(results, Nothing) > 0 Then

            ' Yeah Batch Failed!
            Dim errorMsg As New System.Text.StringBuilder()
            errorMsg.AppendLine($"Failed to batch update variables for file: {Me.Name}")
            For Each ebe2 In results
                Dim errorCode As String = String.Empty
                Dim errorDescription As String = String.Empty
                Me.Vault.Vault15.GetErrorString(ebe2.mlErrorCode, errorCode, errorDescription)
                errorMsg.AppendLine($"{errorCode}: {errorDescription}")
            Next
            Throw New EpdmException(errorMsg.ToString())

        End If
    End Sub

    ''' <summary>
    ''' Gets the variable.
    ''' </summary>
    ''' <param name="variableName">Name of the variable.</param>
    ''' <param name="configuration">The configuration.</param>
    ''' <returns>Variable value</returns>
    Public Function GetVariableValue(variableName As String, configuration As String) As VariableValue

        ' Resolves the name to a vault variable first, then reads the value from the cached
        ' snapshot.
        Dim vaultVariable = Me.Vault.GetVariable(variableName)
        Return GetVariableValue(vaultVariable, configuration)

    End Function

    Private Function IEpdmFile_GetVariableValue(variableName As String, configuration As String) As ObveVik.Activities.Api.VariableValue Implements IEpdmFile.GetVariableValue
        Dim value = GetVariableValue(variableName, configuration)
        ' Copies every field into the API-facing VariableValue type so callers of the interface
        ' get that type.
        Return New ObveVik.Activities.Api.VariableValue With {.Configuration = value.Configuration, .Version = value.Version, .VariableName = value.VariableName,
            .VariableId = value.VariableId, .Variable = value.Variable, .Value = value.Value}
    End Function

    Public Function GetVariableValue(variable As Variable) As VariableValue
        Dim configstr As String = ""
        ' The configuration key follows the same rule as ModelConfiguration, e.g. a .SLDPRT file
        ' reads "@" and a .pdf reads an empty string.
        If Me.SupportsConfigurations Then
            configstr = "@"
        End If
        Return GetVariableValue(variable, configstr)
    End Function

    Public ReadOnly Property ModelConfiguration As String Implements IEpdmFile.ModelConfiguration
        Get
            If Me.SupportsConfigurations Then
                Return "@"
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets the variable value.
    ''' </summary>
    ''' <param name="variable">The variable.</param>
    ''' <param name="configuration">The configuration.</param>
    ''' <returns>Variable value</returns>
    ''' <exception cref="VariableNotFoundException"></exception>
    Public Function GetVariableValue(variable As Variable, configuration As String) As VariableValue

        ' Looks only in the snapshot from the last Init, not in the vault, so a value written
        ' since then is not seen until Update runs; the first entry with the variable's id wins.
        Dim varValue = Me.Variables.ConfigurationVariables(configuration).Where(Function(vv) vv.VariableId = variable.Id).FirstOrDefault()

        If varValue Is Nothing Then
            Dim errorMsg As New System.Text.StringBuilder()
            errorMsg.AppendLine($"Could not read value from file variable: {variable.Id}")
            errorMsg.AppendLine($"Configuration: {configuration}")
            errorMsg.AppendLine($"Parent folder id: {Me.ParentFolder.Id}")
            ' Throws instead of returning Nothing; the message gives the variable id,
            ' configuration and folder id to trace the failed lookup.
            Throw New VariableNotFoundException(errorMsg.ToString())
        End If

        Return varValue
    End Function


    ''' <summary>
    ''' Gets the related drawing.
    ''' </summary>
    ''' <param name="opt">The opt.</param>
    ''' <returns>Related drawing</returns>
    Public Function GetRelatedDrawing(opt As DrawingSearchOption) As IEpdmFile
        ' Only ExactFileName searches; any other option returns Nothing.
        If opt = DrawingSearchOption.ExactFileName Then

            Dim fileLocalPath = Me.LocalPath

            ' Example: a local path C:\Vault\Parts\Bracket.sldprt gives
            ' C:\Vault\Parts\Bracket.slddrw, the same folder and base name.
            Dim drawingFileName As String = Path.GetFileNameWithoutExtension(fileLocalPath) & ".slddrw"
            Dim drawingFilePath As String = Path.Combine(Path.GetDirectoryName(fileLocalPath), drawingFileName)
            Dim drawingFile As IEpdmFile = Nothing

            Try
                ' Only FileNotFoundException is caught and turned into a Nothing result; other
                ' exceptions from GetFile propagate.
                drawingFile = Me.Vault.GetFile(drawingFilePath)

            Catch ex As FileNotFoundException
                ' We don't care, there is no drawing
            End Try

            Return drawingFile
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Ensures that a local copy of the file exist. If there is no local copy, then get latest version locally
    ''' </summary>
    Public Sub EnsureLocalCopy()
        ' A local version of -1 is taken to mean no local copy, so an existing copy, even an old
        ' one, is left as it is.
        If Me.Reference.GetLocalVersionNo(Me.ParentFolder.Id) = -1 Then
            Dim spec As New FileGetSpecification()
            ' Refs off, so only this file is fetched, not its references.
            spec.Refs = False
            Me.GetVersionCopy(0, spec)
        End If
    End Sub

    ''' <summary>
    '''Copies the specified version of this file to the specified or default folder.
    ''' </summary>
    ''' <param name="versionNo">Either the version data, or a file serial number. If this number is greater than or equal to
    ''' 10,000,000, it is presumed to be a version date, not a version number.</param>
    ''' <param name="spec">Holds the parameters need to retrieve the file copy</param>
    Public Sub GetVersionCopy(versionNo As Integer, spec As IFileGetSpecification)
        ' DirectCast needs the concrete FileGetSpecification, which supplies GetFlags; another
        ' IFileGetSpecification throws InvalidCastException.
        Dim fgs = DirectCast(spec, FileGetSpecification)

        Dim copyPath As Object = Nothing
        ' copyPath receives the result path from the API, but it is not used after the call.
        Me.Reference.GetFileCopy(0, versionNo, copyPath, fgs.GetFlags(), "")
    End Sub

    ''' <summary>
    ''' Gets file revision copy
    ''' </summary>
    Public Sub GetRevisionCopy(revisionName As String, spec As IFileGetSpecification)
        Dim fgs = DirectCast(spec, FileGetSpecification)

        Dim copyPath As Object = Nothing
        ' Same as GetVersionCopy, but the copy is chosen by revision name instead of version
        ' number.
        Me.Reference.GetFileCopy(0, revisionName, copyPath, fgs.GetFlags(), "")
    End Sub

    Public ReadOnly Property LocalVersion As Integer Implements IEpdmFile.LocalVersion
        Get
            ' Same folder-based lookup EnsureLocalCopy tests for -1.
            Return Me.Reference.GetLocalVersionNo(Me.ParentFolder.Id)
        End Get
    End Property

    Public ReadOnly Property LocalRevision As String Implements IEpdmFile.LocalRevision
        Get
            Return Me.Reference.GetLocalRevisionName(Me.ParentFolder.Id)
        End Get
    End Property

    Public ReadOnly Property IsLatestVersion As Boolean Implements IEpdmFile.IsLatestVersion
        Get
            ' Compares the vault's latest version with the local copy, not with _version; latest 5
            ' with local 4 gives False.
            Return Me.LatestVersion = Me.LocalVersion
        End Get
    End Property

    Public ReadOnly Property LatestVersion As Integer Implements IEpdmFile.LatestVersion
        Get
            ' Always the vault's current version, whatever version this object is pinned to.
            Return Me.Reference.CurrentVersion
        End Get
    End Property

    <CLSCompliant(False)>
    Public Function GetComputedBom(version As Integer, bomName As String, configurationName As String, positionColumnName As String) As EpdmBom

        ' ShowSelected is fixed in this overload; the other overload lets the caller choose the
        ' flags.
        Dim bomView = Me.Reference.GetComputedBOM(bomName, version, configurationName, EdmBomFlag.EdmBf_ShowSelected)
        Dim bom = Me.Vault.ConvertBomViewToEpdmBom(bomView, positionColumnName)

        ' Marks the result as computed so callers can tell it from a derived BOM, which
        ' GetDerivedBom returns without this tag.
        bom.BomType = BomType.ComputedBom

        Return bom
    End Function

    <CLSCompliant(False)>
    Public Function GetComputedBom(version As Integer, bomName As String, configurationName As String, asBuilt As Boolean, showSelected As Boolean) As EpdmBom
        ' Flags start empty and are added one at a time: asBuilt True with showSelected False
        ' sends AsBuilt only, and both False sends 0.
        Dim bomflag As EdmBomFlag = CType(0, EdmBomFlag)
        If asBuilt Then
            bomflag = bomflag Or EdmBomFlag.EdmBf_AsBuilt
        End If
        If showSelected Then
            bomflag = bomflag Or EdmBomFlag.EdmBf_ShowSelected
        End If
        Dim bomView = Me.Reference.GetComputedBOM(bomName, version, configurationName, bomflag)
        ' No position column name is passed to the conversion in this overload.
        Dim bom = Me.Vault.ConvertBomViewToEpdmBom(bomView, String.Empty)

        bom.BomType = BomType.ComputedBom

        Return bom
    End Function

    Private Function GetDerivedBomHistory() As IEnumerable(Of DerivedBomVersion)

        ' The history is read once before the loop, so every BOM version is matched against the
        ' same list.
        Dim fileVersionHistory = Me.VersionHistory

        Dim bomInfoList() As EdmBomInfo = Nothing
        Dim bomVersionList As New List(Of BomViewVersion)
        Dim derivedBomVersionHistory As New List(Of DerivedBomVersion)

        Me.Reference.GetDerivedBOMs(bomInfoList)
        ' Each derived BOM is handled inside its own Try, so one failing BOM is traced and skipped
        ' while the rest are still processed.
        For Each bomInfo In bomInfoList

            Try

                Dim bom = CType(Me.Vault.Vault15.GetObject(15, bomInfo.mlBomID), EdmBom)

                ' Get bom view
                Dim bomview = bom.GetView(0)
                ' Get bom versions
                If bomview IsNot Nothing Then
                    Dim versions() As EdmBomVersion = Nothing
                    bom.GetVersions(versions)

                    ' Find Date Of Parent File
                    ' And Save this date along with the view
                    For Each v In versions
                        ' Stored as UTC so the timestamp compares the same way as the UTC dates in
                        ' GetDerivedBom.
                        Dim versionTime = v.moDate.ToUniversalTime()

                        ' Ok, now we need to find the file version that matches this date
                        ' Since we are working with IEDMVersion from the version history
                        ' And we need to something similar to I edMVersion5, we are going to
                        ' Compare the dates on both
                        Dim verTs = v.moDate.ToFileTimeUtc()


                        ' Matching needs exact equality of file times, so a BOM version saved at a
                        ' time different from every file version is dropped.
                        Dim matchingFileVersion = fileVersionHistory.Where(Function(fh) fh.VersionTimeStamp = verTs).FirstOrDefault()
                        If matchingFileVersion IsNot Nothing Then
                            Dim derivedVersion As New DerivedBomVersion()
                            derivedVersion.BomName = bomInfo.mbsBomName
                            derivedVersion.FileVersionNumber = matchingFileVersion.VersionNumber
                            derivedVersion.BomViewVersion = New BomViewVersion() With {.TimeStamp = versionTime, .View = bomview}

                            derivedBomVersionHistory.Add(derivedVersion)
                        End If

                    Next
                End If

            Catch ex As Exception
                ' Errors are only written to trace output; a failing BOM adds nothing to the
                ' result.
                Trace.WriteLine(ex.Message)
            End Try
        Next

        Return derivedBomVersionHistory
    End Function

    <CLSCompliant(False)>
    Public Function GetDerivedBom(bomName As String) As EpdmBom

        ' Get list of Derived Boms
        Dim derivedBomName = $"{Me.Name}: {bomName}"
        Dim edmBomInfoList As EdmBomInfo() = Nothing

        Dim bomVersionList As New List(Of BomViewVersion)

        ' The API fills edmBomInfoList with every derived BOM of this file.
        Me.Reference.GetDerivedBOMs(edmBomInfoList)
        For Each bomInfo In edmBomInfoList
            If String.Equals(bomInfo.mbsBomName, derivedBomName, StringComparison.InvariantCultureIgnoreCase) Then

                Try
                    Dim bom = CType(Me.Vault.Vault15.GetObject(15, bomInfo.mlBomID), EdmBom)

                    ' Get bom view
                    Dim bomview = bom.GetView(0)
                    ' Get bom versions
                    If bomview IsNot Nothing Then
                        Dim versions() As EdmBomVersion = Nothing
                        bom.GetVersions(versions)

                        ' Find Date Of Parent File
                        ' And Save this date along with the view
                        Dim bomViewDate As Date? = Nothing
                        ' Keeps the newest version date of this BOM in UTC; with three versions
                        ' the latest of the three is stored.
                        For Each v In versions
                            If Not bomViewDate.HasValue Then
                                bomViewDate = v.moDate.ToUniversalTime()
                            Else
                                If bomViewDate.Value < v.moDate.ToUniversalTime() Then
                                    bomViewDate = v.moDate.ToUniversalTime()
                                End If
                            End If
                        Next

                        ' A BOM with no versions leaves bomViewDate empty and adds nothing to the
                        ' list.
                        If bomViewDate.HasValue Then
                            Dim bomview5 As New BomViewVersion()
                            bomview5.TimeStamp = bomViewDate.Value
                            bomview5.View = bomview
                            bomVersionList.Add(bomview5)
                        End If
                    End If
                Catch ex As Exception
                    ' Failures are traced and the loop moves on to the next BOM.
                    Trace.WriteLine(ex.Message)
                End Try

            End If
        Next

        ' With no matching BOM the result is Nothing, not an exception.
        If bomVersionList.Count = 0 Then
            Return Nothing
        End If

        ' If several BOMs match the name, the one with the newest version date is converted.
        Dim theView = bomVersionList.OrderByDescending(Function(bvv) bvv.TimeStamp).FirstOrDefault()

        Return Me.Vault.ConvertBomViewToEpdmBom(theView.View, String.Empty)
    End Function

    ''' <summary>
    ''' Pairs a BOM view with the UTC timestamp used to order or match it.
    ''' </summary>
    Structure BomViewVersion
        Property TimeStamp As Date
        Property View As IEdmBomView
    End Structure

End Class
