' Stand-in for the SOLIDWORKS PDM Professional (EPDM) interop (EPDM.Interop.epdm): its enumerations.
' Members are those the project names (and, for EdmCmdType, the command names an add-in is called with).
' Where the project's code passes a literal value (EdmCmdType, EdmObjectType, EdmCmdNodeProp) the member
' carries that value. Values marked "stand-in value" are not taken from the documentation.

Namespace EPDM.Interop.epdm

    ''' <summary>Add-in command types. Values 1-51 follow the literals in the project's code; the task values are stand-in values.</summary>
    Public Enum EdmCmdType
        EdmCmd_Menu = 1
        EdmCmd_PreLock = 3
        EdmCmd_PostLock = 4
        EdmCmd_PreUnlock = 5
        EdmCmd_PostUnlock = 6
        EdmCmd_PreUndoLock = 7
        EdmCmd_PostUndoLock = 8
        EdmCmd_PreState = 9
        EdmCmd_PostState = 10
        EdmCmd_PreAdd = 11
        EdmCmd_PostAdd = 12
        EdmCmd_PreDelete = 13
        EdmCmd_PostDelete = 14
        EdmCmd_PreRename = 15
        EdmCmd_PostRename = 16
        EdmCmd_PreShare = 17
        EdmCmd_PostShare = 18
        EdmCmd_PreMove = 19
        EdmCmd_PostMove = 20
        EdmCmd_PreCopy = 21
        EdmCmd_PostCopy = 22
        EdmCmd_InstallAddIn = 23
        EdmCmd_UninstallAddIn = 24
        EdmCmd_PreGet = 25
        EdmCmd_PostGet = 26
        EdmCmd_PreAddFolder = 27
        EdmCmd_PostAddFolder = 28
        EdmCmd_PostDeleteFolder = 30
        EdmCmd_PreRenameFolder = 31
        EdmCmd_PostRenameFolder = 32
        EdmCmd_PreDestroy = 33
        EdmCmd_PostDestroy = 34
        EdmCmd_PreMoveFolder = 35
        EdmCmd_PostMoveFolder = 36
        EdmCmd_CardButton = 37
        EdmCmd_CardInput = 38
        EdmCmd_CardListSrc = 39
        EdmCmd_SerialNo = 40
        EdmCmd_PreLabel = 46
        EdmCmd_PostLabel = 47
        EdmCmd_PreLabelDelete = 48
        EdmCmd_PostLabelDelete = 49
        EdmCmd_PreLabelModify = 50
        EdmCmd_PostLabelModify = 51
        EdmCmd_TaskSetup = 52
        EdmCmd_TaskSetupButton = 53
        EdmCmd_TaskLaunch = 54
        EdmCmd_TaskRun = 55
        EdmCmd_TaskDetails = 56
        EdmCmd_TaskLaunchButton = 57
    End Enum

    ''' <summary>Object types; EdmObject_BOM is 15 as the project's code passes it; the others are stand-in values.</summary>
    Public Enum EdmObjectType
        EdmObject_File = 1
        EdmObject_Folder = 2
        EdmObject_User = 3
        EdmObject_Variable = 4
        EdmObject_Workflow = 5
        EdmObject_State = 6
        EdmObject_Transition = 7
        EdmObject_BOM = 15
    End Enum

    ''' <summary>Properties of a command node; 1 and 2 as the project's code passes them (stand-in names).</summary>
    Public Enum EdmCmdNodeProp
        EdmCmdNodeProp_IsTopNode = 1
        EdmCmdNodeProp_ReferencedFileIDs = 2
    End Enum

    ''' <summary>Utilities made by IEdmVault5.CreateUtility (stand-in values).</summary>
    Public Enum EdmUtility
        EdmUtil_BatchUpdate = 1
        EdmUtil_SerNo = 2
        EdmUtil_TemplateMgr = 3
        EdmUtil_VariableMgr = 4
    End Enum

    ''' <summary>Menu flags for IEdmCmdMgr5.AddCmd (stand-in values).</summary>
    <Flags>
    Public Enum EdmMenuFlags
        EdmMenu_OnlyFiles = 1
        EdmMenu_OnlyFolders = 2
        EdmMenu_OnlySingleSelection = 4
        EdmMenu_OnlyMultipleSelection = 8
        EdmMenu_MustHaveSelection = 16
        EdmMenu_ContextMenuItem = 32
        EdmMenu_Administration = 64
        EdmMenu_OnlyInContextMenu = 128
        EdmMenu_HasToolbarButton = 256
    End Enum

    ''' <summary>Reference flags for reference trees (stand-in values).</summary>
    <Flags>
    Public Enum EdmRefFlags
        EdmRef_Static = 1
    End Enum

    ''' <summary>Flags for computed bills of materials (stand-in values).</summary>
    <Flags>
    Public Enum EdmBomFlag
        EdmBf_AsBuilt = 1
        EdmBf_ShowSelected = 2
    End Enum

    ''' <summary>Flags for IEdmFile5.GetFileCopy; EdmGet_Refs is 1 as the project's code passes it, the others are stand-in values.</summary>
    <Flags>
    Public Enum EdmGetFlag
        EdmGet_Refs = 1
        EdmGet_RefsOnlyMissing = 2
        EdmGet_RefsOverwriteLocked = 4
        EdmGet_RefsLatestVersion = 8
        EdmGet_MakeReadOnly = 16
        EdmGet_ForPreview = 32
        EdmGet_DisableRefresh = 64
    End Enum

    ''' <summary>Comparisons for search conditions on variables (stand-in values).</summary>
    Public Enum EdmVarOp
        EdmVarOp_Equal = 1
        EdmVarOp_NotEqual = 2
        EdmVarOp_Less = 3
        EdmVarOp_Greater = 4
        EdmVarOp_LessEqual = 5
        EdmVarOp_GreaterEqual = 6
        EdmVarOp_Contain = 7
        EdmVarOp_NotContain = 8
        EdmVarOp_NumEqual = 9
        EdmVarOp_NumNotEqual = 10
        EdmVarOp_NumLess = 11
        EdmVarOp_NumGreater = 12
        EdmVarOp_NumLessEqual = 13
        EdmVarOp_NumGreaterEqual = 14
        EdmVarOp_DateEqual = 15
        EdmVarOp_DateNotEqual = 16
        EdmVarOp_DateLess = 17
        EdmVarOp_DateGreater = 18
        EdmVarOp_DateLessEqual = 19
        EdmVarOp_DateGreaterEqual = 20
    End Enum

    ''' <summary>Search tokens for IEdmSearch5.SetToken (stand-in values).</summary>
    Public Enum EdmSearchToken
        EdmSearchToken_FileName = 1
        EdmSearchToken_FindFiles = 2
        EdmSearchToken_FindFolders = 3
        EdmSearchToken_FindItems = 4
        EdmSearchToken_FolderId = 5
        EdmSearchToken_Recursive = 6
        EdmSearchToken_AllVersions = 7
        EdmSearchToken_Locked = 8
        EdmSearchToken_Unlocked = 9
        EdmSearchToken_LockedBy = 10
        EdmSearchToken_StateId = 11
        EdmSearchToken_StateName = 12
        EdmSearchToken_StateAfter = 13
        EdmSearchToken_StateBefore = 14
        EdmSearchToken_StateByUser = 15
        EdmSearchToken_StateHistoric = 16
        EdmSearchToken_WorkflowName = 17
        EdmSearchToken_VersionComment = 18
        EdmSearchToken_VersionAfter = 19
        EdmSearchToken_VersionBefore = 20
        EdmSearchToken_VersionsByUser = 21
        EdmSearchToken_LabelName = 22
        EdmSearchToken_LabelAfter = 23
        EdmSearchToken_LabelBefore = 24
        EdmSearchToken_LabelByUser = 25
        EdmSearchToken_LabelComment = 26
        EdmSearchToken_ContentText = 27
        EdmSearchToken_ContentTextExact = 28
        EdmSearchToken_ContentTextInBody = 29
        EdmSearchToken_ContentTextInProperties = 30
        EdmSearchToken_ContentTextOr = 31
        EdmSearchToken_HistoryString = 32
        EdmSearchToken_HistoryStringAfter = 33
        EdmSearchToken_HistoryStringBefore = 34
        EdmSearchToken_HistoryString_Config = 35
        EdmSearchToken_HistoryString_FileName = 36
        EdmSearchToken_HistoryString_Labels = 37
        EdmSearchToken_HistoryString_Revision = 38
        EdmSearchToken_HistoryString_State = 39
        EdmSearchToken_HistoryString_VariableVal = 40
        EdmSearchToken_HistoryString_Version = 41
    End Enum

    ''' <summary>Task states; both naming forms the project uses are present (stand-in values).</summary>
    Public Enum EdmTaskStatus
        EdmTaskStatus_Pending = 0
        EdmTaskStat_Running = 1
        EdmTaskStat_DoneOK = 2
        EdmTaskStat_DoneFailed = 3
        EdmTaskStatus_Abort = 5
    End Enum

    ''' <summary>Message box buttons, as the Windows message box numbers them.</summary>
    Public Enum EdmMBoxType
        EdmMbt_OKOnly = 0
        EdmMbt_OKCancel = 1
        EdmMbt_AbortRetryIgnore = 2
        EdmMbt_YesNoCancel = 3
        EdmMbt_YesNo = 4
        EdmMbt_RetryCancel = 5
    End Enum

    ''' <summary>Message box answers, as the Windows message box numbers them.</summary>
    Public Enum EdmMBoxResult
        EdmMbr_Ok = 1
        EdmMbr_Cancel = 2
        EdmMbr_Abort = 3
        EdmMbr_Retry = 4
        EdmMbr_Ignore = 5
        EdmMbr_Yes = 6
        EdmMbr_No = 7
    End Enum

End Namespace
