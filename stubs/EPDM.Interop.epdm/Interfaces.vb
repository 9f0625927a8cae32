' Stand-in for the SOLIDWORKS PDM Professional (EPDM) interop (EPDM.Interop.epdm): its interfaces.
' Numbered interfaces derive from the one before them; the members the project calls sit on the first of each
' family, so every numbered version exposes them. IEdmAddIn5, IEdmCallback6, IEdmCmdMgr5, IEdmTaskInstance,
' IEdmTaskProperties and IEdmCmdNode are implemented by add-ins or by whatever plays the host.

Namespace EPDM.Interop.epdm

#Region "Add-ins and the host's callbacks"

    Public Interface IEdmAddIn5
        Sub GetAddInInfo(ByRef poInfo As EdmAddInInfo, ByVal poVault As IEdmVault5, ByVal poCmdMgr As IEdmCmdMgr5)
        Sub OnCmd(ByRef poCmd As EdmCmd, ByRef ppoData As EdmCmdData())
    End Interface

    Public Interface IEdmCmdMgr5
        Sub AddCmd(lCmdID As Integer, bsMenuString As String, Optional lEdmMenuFlags As Integer = 0, Optional bsStatusBarHelp As String = "", Optional bsToolbarToolTip As String = "", Optional lToolbarButtonIndex As Integer = -1, Optional lToolbarImageID As Integer = 0)
        Sub AddHook(eCmdType As EdmCmdType, Optional poExtra As Object = Nothing)
    End Interface

    Public Interface IEdmCallback6
        Sub SetProgressRange(ByVal lBarIndex As Integer, ByVal lMax As Integer)
        Function SetProgress(ByVal lBarIndex As Integer, ByVal lPos As Integer, ByVal bsMsg As String) As Boolean
        Sub SetStatusMessage(ByVal lBarIndex As Integer, ByVal bsMessage As String)
        Function MsgBox(ByVal lParentWnd As Integer, ByVal lMsgID As Integer, ByVal bsMsg As String, Optional ByVal eType As EdmMBoxType = EdmMBoxType.EdmMbt_OKOnly) As EdmMBoxResult
        Sub Resolve(ByVal lParentWnd As Integer, ByRef ppoItems() As EdmCmdData)
    End Interface

    Public Interface IEdmCmdNode
        Function GetProperty(eProperty As EdmCmdNodeProp, Optional oDefault As Object = Nothing) As Object
    End Interface

    Public Interface IEdmTaskProperties
        Property TaskFlags As Integer
        Function GetValEx(bsValName As String) As Object
        Sub SetValEx(bsValName As String, oValue As Object)
        Sub SetSetupPages(ppoPages As EdmTaskSetupPage())
        Sub SetMenuCmds(ppoCmds As EdmTaskMenuCmd())
    End Interface

    Public Interface IEdmTaskInstance
        ReadOnly Property ID As Integer
        ReadOnly Property TaskName As String
        ReadOnly Property TaskGUID As String
        ReadOnly Property InstanceGUID As String
        Function GetValEx(bsValName As String) As Object
        Sub SetValEx(bsValName As String, oValue As Object)
        Sub SetStatus(eStatus As EdmTaskStatus, Optional lHRESULT As Integer = 0, Optional bsCustomMsg As String = "")
    End Interface

#End Region

#Region "Vault"

    Public Interface IEdmVault5
        ReadOnly Property Name As String
        ReadOnly Property RootFolderPath As String
        ReadOnly Property RootFolder As IEdmFolder5
        ReadOnly Property IsLoggedIn As Boolean
        Property SilentMode As Boolean
        ReadOnly Property Language As Integer
        Sub Login(bsUserName As String, bsPassword As String, bsVaultName As String)
        Sub LoginAuto(bsVaultName As String, lParentWnd As Integer)
        Function GetObject(eType As EdmObjectType, lObjectID As Integer) As IEdmObject5
        Function GetFileFromPath(bsPath As String, ByRef ppoRetParentFolder As IEdmFolder5) As IEdmFile5
        Function GetFolderFromPath(bsPath As String) As IEdmFolder5
        Function CreateUtility(eType As EdmUtility) As Object
        Function CreateSearch() As IEdmSearch5
        Function MsgBox(lParentWnd As Integer, bsMsg As String, Optional eType As EdmMBoxType = EdmMBoxType.EdmMbt_OKOnly, Optional bsCaption As String = "") As EdmMBoxResult
        Sub GetErrorString(lErrorCode As Integer, ByRef pbsErrorName As String, ByRef pbsErrorDesc As String)
        Sub GetVaultViews(ByRef ppoViews As EdmViewInfo(), Optional bOnlyLoggedIn As Boolean = False)
    End Interface

    Public Interface IEdmVault11
        Inherits IEdmVault5
    End Interface

    Public Interface IEdmVault15
        Inherits IEdmVault11
    End Interface

    Public Interface IEdmVault21
        Inherits IEdmVault15
    End Interface

#End Region

#Region "Objects, files and folders"

    Public Interface IEdmPos5
        ReadOnly Property IsNull As Boolean
    End Interface

    Public Interface IEdmObject5
        ReadOnly Property ID As Integer
        ReadOnly Property Name As String
        ReadOnly Property ObjectType As EdmObjectType
        ReadOnly Property Vault As IEdmVault5
        Function IsKindOf(eType As EdmObjectType) As Boolean
    End Interface

    Public Interface IEdmFolder5
        Inherits IEdmObject5
        ReadOnly Property LocalPath As String
        ReadOnly Property ParentFolder As IEdmFolder5
        Function GetFirstFilePosition() As IEdmPos5
        Function GetNextFile(poPos As IEdmPos5) As IEdmFile5
        Function GetFirstSubFolderPosition() As IEdmPos5
        Function GetNextSubFolder(poPos As IEdmPos5) As IEdmFolder5
        Function GetFile(bsFileName As String) As IEdmFile5
        Function GetSubFolder(bsFolderName As String) As IEdmFolder5
        Function AddFolder(lParentWnd As Integer, bsFolderName As String) As IEdmFolder5
        Function AddFile(lParentWnd As Integer, bsSrcPath As String, Optional bsNewFileName As String = "", Optional lEdmAddFlags As Integer = 0) As Integer
        Sub AddFiles(lParentWnd As Integer, ByRef ppoFiles As EdmAddFileInfo(), Optional poCallback As IEdmCallback6 = Nothing)
    End Interface

    Public Interface IEdmFolder8
        Inherits IEdmFolder5
    End Interface

    Public Interface IEdmFolder9
        Inherits IEdmFolder8
    End Interface

    Public Interface IEdmFile5
        Inherits IEdmObject5
        ReadOnly Property CurrentVersion As Integer
        ReadOnly Property CurrentState As IEdmState5
        ReadOnly Property IsLocked As Boolean
        ReadOnly Property LockedByUser As IEdmUser5
        ReadOnly Property LockedOnComputer As String
        ReadOnly Property LockPath As String
        Function GetLocalPath(lFolderID As Integer) As String
        Function GetLocalVersionNo(oFolderIDorPath As Object) As Integer
        Function GetLocalRevisionName(oFolderIDorPath As Object) As String
        Function GetFirstFolderPosition() As IEdmPos5
        Function GetNextFolder(poPos As IEdmPos5) As IEdmFolder5
        Sub LockFile(lParentFolderID As Integer, lParentWnd As Integer, Optional lEdmLockFlags As Integer = 0)
        Sub UnlockFile(lParentWnd As Integer, bsComment As String, Optional lEdmUnlockFlags As Integer = 0, Optional poIEdmRefCallback As Object = Nothing)
        Sub UndoLockFile(lParentWnd As Integer, Optional bForce As Boolean = False)
        Sub GetFileCopy(lParentWnd As Integer, Optional oVersionNoOrRevisionName As Object = Nothing, Optional ByRef oPathOrFolderID As Object = Nothing, Optional lEdmGetFlags As Integer = 0, Optional bsSubFolder As String = "")
        Function GetReferenceTree(lParentFolderID As Integer, Optional lVersion As Integer = 0) As IEdmReference5
        Function GetConfigurations(Optional lVersion As Integer = 0) As EdmStrLst5
        Function GetEnumeratorVariable(Optional bsCfgName As String = "") As IEdmEnumeratorVariable5
        Function GetComputedBOM(oBomLayoutNameOrID As Object, lVersionNo As Integer, bsConfiguration As String, lEdmBomFlags As Integer) As IEdmBomView
        Sub GetDerivedBOMs(ByRef ppoDerivedBOMs As EdmBomInfo())
    End Interface

    Public Interface IEdmFile11
        Inherits IEdmFile5
    End Interface

    Public Interface IEdmEnumeratorVersion5
        Function GetFirstVersionPosition() As IEdmPos5
        Function GetNextVersion(poPos As IEdmPos5) As IEdmVersion5
    End Interface

    Public Interface IEdmVersion5
        ReadOnly Property VersionNo As Integer
        ReadOnly Property VersionDate As Date
        ReadOnly Property Comment As String
        ReadOnly Property File As IEdmFile5
    End Interface

    Public Interface IEdmVersion8
        Inherits IEdmVersion5
    End Interface

    Public Interface IEdmReference5
        ReadOnly Property Name As String
        ReadOnly Property File As IEdmFile5
        ReadOnly Property FolderID As Integer
        ReadOnly Property VersionRef As Integer
        ReadOnly Property FoundPath As String
        Function GetFirstChildPosition4(ByRef bsConfiguration As String, bIncludeRefs As Boolean, bUseVersionBom As Boolean, bIncludeFileAddedViaRefOption As Boolean, lEdmRefFlags As Integer, bsVariableName As String, lVersion As Integer) As IEdmPos5
        Function GetNextChild(poPos As IEdmPos5) As IEdmReference5
    End Interface

    Public Interface IEdmReference10
        Inherits IEdmReference5
    End Interface

    Public Interface IEdmStrLst5
        ReadOnly Property Count As Integer
        Function GetHeadPosition() As IEdmPos5
        Function GetNext(poPos As IEdmPos5) As String
    End Interface

    Public Interface EdmStrLst5
        Inherits IEdmStrLst5
    End Interface

#End Region

#Region "Variables"

    Public Interface IEdmVariable5
        Inherits IEdmObject5
    End Interface

    Public Interface IEdmVariableMgr5
        Function GetVariable(oNameOrID As Object) As IEdmVariable5
        Function GetFirstVariablePosition() As IEdmPos5
        Function GetNextVariable(poPos As IEdmPos5) As IEdmVariable5
    End Interface

    Public Interface IEdmVariableMgr6
        Inherits IEdmVariableMgr5
    End Interface

    Public Interface IEdmEnumeratorVariable5
        Function GetVar(bsVarName As String, bsCfgName As String, ByRef poRetValue As Object) As Boolean
        Sub SetVar(bsVarName As String, bsCfgName As String, ByRef poValue As Object, Optional bOnlyIfPartOfCard As Boolean = False)
        Sub CloseFile(bFlushChanges As Boolean)
    End Interface

    Public Interface IEdmEnumeratorVariable9
        Inherits IEdmEnumeratorVariable5
        Sub GetVersionVars(lVersion As Integer, lFolderID As Integer, ByRef ppoRetVars As Object(), ByRef ppoRetConfs As String(), ByRef poRetData As EdmGetVarData)
    End Interface

    Public Interface IEdmVariableValue6
        ReadOnly Property VariableName As String
        ReadOnly Property VariableID As Integer
        Function GetValue(bsCfgName As String) As Object
    End Interface

    Public Interface IEdmBatchUpdate2
        Sub SetVar(lFileID As Integer, lVariableID As Integer, ByRef poValue As Object, bsCfgName As String, Optional lEdmBatchFlags As Integer = 0)
        Function CommitUpdate(ByRef ppoErrors As EdmBatchError2(), Optional poCallback As Object = Nothing) As Integer
    End Interface

#End Region

#Region "Users, workflows, templates and serial numbers"

    Public Interface IEdmUser5
        Inherits IEdmObject5
        ReadOnly Property IsLoggedIn As Boolean
    End Interface

    Public Interface IEdmUser10
        Inherits IEdmUser5
        ReadOnly Property FullName As String
        ReadOnly Property Initials As String
        ReadOnly Property Email As String
        ReadOnly Property UserData As String
    End Interface

    Public Interface IEdmUserMgr5
        Function GetLoggedInUser() As IEdmUser5
        Function GetUser(oNameOrID As Object) As IEdmUser5
        Function GetFirstUserPosition() As IEdmPos5
        Function GetNextUser(poPos As IEdmPos5) As IEdmUser5
    End Interface

    Public Interface IEdmWorkflow5
        Inherits IEdmObject5
        Function GetFirstStatePosition() As IEdmPos5
        Function GetNextState(poPos As IEdmPos5) As IEdmState5
        Function GetFirstTransitionPosition() As IEdmPos5
        Function GetNextTransition(poPos As IEdmPos5) As IEdmTransition5
    End Interface

    Public Interface IEdmWorkflow6
        Inherits IEdmWorkflow5
    End Interface

    Public Interface IEdmState5
        Inherits IEdmObject5
        ReadOnly Property WorkflowID As Integer
        Function GetFirstTransitionPosition(Optional bOnlyOutgoing As Boolean = False) As IEdmPos5
        Function GetNextTransition(poPos As IEdmPos5) As IEdmTransition5
        Function GetFirstFilePosition() As IEdmPos5
        Function GetNextFile(poPos As IEdmPos5) As IEdmFile5
    End Interface

    Public Interface IEdmState6
        Inherits IEdmState5
    End Interface

    Public Interface IEdmState7
        Inherits IEdmState6
    End Interface

    Public Interface IEdmTransition5
        Inherits IEdmObject5
        ReadOnly Property WorkflowID As Integer
        ReadOnly Property FromState As IEdmState5
        ReadOnly Property ToState As IEdmState5
    End Interface

    Public Interface IEdmTransition6
        Inherits IEdmTransition5
    End Interface

    Public Interface IEdmTransition9
        Inherits IEdmTransition6
    End Interface

    Public Interface IEdmTemplate5
        Function GetMenuString() As String
        Function Run(lParentWnd As Integer, lCurrentFolderID As Integer, Optional bRunNow As Boolean = True) As Object
    End Interface

    Public Interface IEdmTemplate53
        Inherits IEdmTemplate5
    End Interface

    Public Interface IEdmTemplate6
        Inherits IEdmTemplate53
    End Interface

    Public Interface IEdmTemplateMgr5
        Function GetFirstTemplatePosition() As IEdmPos5
        Function GetNextTemplate(poPos As IEdmPos5) As IEdmTemplate5
    End Interface

    Public Interface IEdmSerNoValue
        ReadOnly Property Value As String
    End Interface

    Public Interface IEdmSerNoGen7
        Sub GetSerialNumberNames(ByRef ppoRetNames As String())
        Function AllocSerNoValue(bsSerNoName As String, lParentWnd As Integer, bsPath As String, lFileID As Integer, lFolderID As Integer, lProjectID As Integer, lCurrentFolderID As Integer) As IEdmSerNoValue
    End Interface

#End Region

#Region "Search"

    Public Interface IEdmSearch5
        Sub SetToken(eToken As EdmSearchToken, oValue As Object)
        Function GetFirstResult() As IEdmSearchResult5
        Function GetNextResult() As IEdmSearchResult5
    End Interface

    Public Interface IEdmSearch8
        Inherits IEdmSearch5
        Sub AddVariable2(oVariableNameOrID As Object, oValue As Object, Optional eOperator As EdmVarOp = EdmVarOp.EdmVarOp_Equal)
        Sub BeginAND()
        Sub EndAND()
        Sub BeginOR()
        Sub EndOR()
    End Interface

    Public Interface IEdmSearchResult5
        Inherits IEdmObject5
        ReadOnly Property Path As String
        ReadOnly Property Version As Integer
        ReadOnly Property ParentFolderID As Integer
        ReadOnly Property StateName As String
        ReadOnly Property LockedByUserName As String
        ReadOnly Property LockedOnComputer As String
        ReadOnly Property LockPath As String
        ReadOnly Property FileSize As Integer
        ReadOnly Property FileDate As Object
    End Interface

#End Region

#Region "Bills of materials"

    Public Interface IEdmBom
        Inherits IEdmObject5
        Function GetView(lVersionNo As Integer) As IEdmBomView
        Sub GetVersions(ByRef ppoVersions As EdmBomVersion())
    End Interface

    Public Interface EdmBom
        Inherits IEdmBom
    End Interface

    Public Interface IEdmBomView
        Sub GetColumns(ByRef ppoColumns As EdmBomColumn())
        Sub GetRows(ByRef ppoRows As Object())
    End Interface

    Public Interface IEdmBomCell
        Function GetTreeLevel() As Integer
        Function GetPathName() As String
        Sub GetVar(lVariableID As Integer, lColumnType As Integer, ByRef poValue As Object, ByRef poComputedValue As Object, ByRef pbsConfiguration As String, ByRef pbReadOnly As Boolean)
    End Interface

#End Region

End Namespace
