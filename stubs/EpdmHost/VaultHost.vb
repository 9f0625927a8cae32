' Runner for the ObveVik EPDM add-in (090): plays the vault host's part and no more. It logs in to a stand-in vault
' view (EPDM.Interop.epdm), loads the add-in class from its DLL as the vault does (the public class that implements
' IEdmAddIn5), asks it for its GetAddInInfo, refuses it when it needs a newer client than the host's version, and
' sends OnCmd for what a user's click sets off: one of its menu commands, a state change, a card button or a task.
' The host sends only what the add-in registered through IEdmCmdMgr5.AddCmd and AddHook.
Imports System.Reflection
Imports EPDM.Interop.epdm

Public Class VaultHost

    Private ReadOnly _vault As EdmVault5
    Private ReadOnly _version As Version
    Private _addIn As IEdmAddIn5
    Private _info As EdmAddInInfo
    Private _cmdMgr As HostCmdMgr

    Public Sub New(vaultName As String, hostVersion As Version)
        _vault = New EdmVault5()
        _vault.LoginAuto(vaultName, 0)
        _version = hostVersion
    End Sub

    Public ReadOnly Property Vault As EdmVault5
        Get
            Return _vault
        End Get
    End Property

    Public ReadOnly Property Info As EdmAddInInfo
        Get
            Return _info
        End Get
    End Property

    ''' <summary>What the loaded add-in registered; Nothing while none is loaded.</summary>
    Public ReadOnly Property CmdMgr As HostCmdMgr
        Get
            Return _cmdMgr
        End Get
    End Property

    Public Shared Function CreateAddIn(addInPath As String) As IEdmAddIn5
        Dim addInType = Assembly.LoadFrom(addInPath).GetExportedTypes().First(Function(t) t.IsClass AndAlso Not t.IsAbstract AndAlso GetType(IEdmAddIn5).IsAssignableFrom(t))
        Return DirectCast(Activator.CreateInstance(addInType), IEdmAddIn5)
    End Function

    ''' <summary>Asks the add-in what it is and what it hooks. False when the host refuses it (it needs a newer version).</summary>
    Public Function Load(addIn As IEdmAddIn5) As Boolean
        Dim addInInfo As New EdmAddInInfo
        Dim mgr As New HostCmdMgr
        addIn.GetAddInInfo(addInInfo, _vault, mgr)
        _info = addInInfo
        If New Version(addInInfo.mlRequiredVersionMajor, addInInfo.mlRequiredVersionMinor) > _version Then Return False
        _addIn = addIn
        _cmdMgr = mgr
        Return True
    End Function

    ''' <summary>The user picks one of the add-in's menu commands, on a file or (without one) in the vault's root.</summary>
    Public Function Menu(commandId As Integer, Optional filePath As String = Nothing) As EdmCmd
        If Not _cmdMgr.Commands.ContainsKey(commandId) Then Throw New InvalidOperationException(String.Format("The add-in has no command {0}.", commandId))
        Dim data As EdmCmdData() = {}
        Dim folderId = _vault.RootFolder.ID
        If filePath IsNot Nothing Then
            Dim folder As IEdmFolder5 = Nothing
            Dim file = FileAt(filePath, folder)
            folderId = folder.ID
            data = {New EdmCmdData With {.mlObjectID1 = file.ID, .mlObjectID3 = folder.ID}}
        End If
        Return Send(New EdmCmd With {.meCmdType = EdmCmdType.EdmCmd_Menu, .mlCmdID = commandId, .mlCurrentFolderID = folderId}, data)
    End Function

    ''' <summary>
    ''' The user changes a file's state through a transition of its workflow: PreState first, and PostState unless the
    ''' add-in cancelled. Returns the last command sent (Nothing when the add-in hooks neither).
    ''' </summary>
    Public Function ChangeState(filePath As String, transitionName As String) As EdmCmd?
        Dim folder As IEdmFolder5 = Nothing
        Dim file = FileAt(filePath, folder)
        Dim fromState = file.CurrentState
        Dim transition As IEdmTransition5 = Nothing
        Dim pos = fromState.GetFirstTransitionPosition(True)
        While Not pos.IsNull
            Dim t = fromState.GetNextTransition(pos)
            If String.Equals(t.Name, transitionName, StringComparison.OrdinalIgnoreCase) Then transition = t
        End While
        If transition Is Nothing Then Throw New InvalidOperationException(String.Format("{0} has no transition {1} from {2}.", filePath, transitionName, fromState.Name))
        Dim data = {New EdmCmdData With {.mlObjectID1 = file.ID, .mlObjectID2 = folder.ID, .mlObjectID3 = transition.ID,
                                         .mlObjectID4 = _vault.GetLoggedInUser().ID, .mbsStrData2 = transition.ToState.Name,
                                         .mlLongData1 = fromState.ID, .mlLongData2 = transition.ToState.ID}}
        Dim result As EdmCmd? = Nothing
        If _cmdMgr.Hooks.Contains(EdmCmdType.EdmCmd_PreState) Then
            result = Send(New EdmCmd With {.meCmdType = EdmCmdType.EdmCmd_PreState, .mlCurrentFolderID = folder.ID}, data)
            If result.Value.mbCancel <> 0 Then Return result
        End If
        ' The vault changes the file's state here; the stand-in vault has no call for it, so the file keeps its state.
        If _cmdMgr.Hooks.Contains(EdmCmdType.EdmCmd_PostState) Then
            result = Send(New EdmCmd With {.meCmdType = EdmCmdType.EdmCmd_PostState, .mlCurrentFolderID = folder.ID}, data)
        End If
        Return result
    End Function

    ''' <summary>The user clicks a button on a file's data card; the button's command string goes with it.</summary>
    Public Function CardButton(filePath As String, commandString As String) As EdmCmd
        If Not _cmdMgr.Hooks.Contains(EdmCmdType.EdmCmd_CardButton) Then Throw New InvalidOperationException("The add-in hooks no card button.")
        Dim folder As IEdmFolder5 = Nothing
        Dim file = FileAt(filePath, folder)
        Dim data = {New EdmCmdData With {.mlObjectID1 = file.ID, .mlObjectID2 = folder.ID}}
        Return Send(New EdmCmd With {.meCmdType = EdmCmdType.EdmCmd_CardButton, .mbsComment = commandString, .mlCurrentFolderID = folder.ID}, data)
    End Function

    ''' <summary>
    ''' The administrator sets up a task of the add-in and clicks OK on its setup page; then a user launches it on a
    ''' file, and unless the launch is cancelled the vault runs it.
    ''' </summary>
    Public Function RunTask(filePath As String) As HostTask
        If Not _cmdMgr.Hooks.Contains(EdmCmdType.EdmCmd_TaskRun) Then Throw New InvalidOperationException("The add-in has no task.")
        Dim task As New HostTask("ObveVik task")
        Send(New EdmCmd With {.meCmdType = EdmCmdType.EdmCmd_TaskSetup, .mpoExtra = task}, {})
        Send(New EdmCmd With {.meCmdType = EdmCmdType.EdmCmd_TaskSetupButton, .mbsComment = "OK", .mpoExtra = task}, {})
        Dim folder As IEdmFolder5 = Nothing
        Dim file = FileAt(filePath, folder)
        Dim data = {New EdmCmdData With {.mlObjectID1 = file.ID, .mlObjectID2 = folder.ID}}
        Dim launch = Send(New EdmCmd With {.meCmdType = EdmCmdType.EdmCmd_TaskLaunch, .mpoExtra = task, .mlCurrentFolderID = folder.ID}, data)
        If launch.mbCancel <> 0 Then Return task
        Send(New EdmCmd With {.meCmdType = EdmCmdType.EdmCmd_TaskRun, .mpoExtra = task, .mlCurrentFolderID = folder.ID}, data)
        Return task
    End Function

    Private Function FileAt(filePath As String, ByRef folder As IEdmFolder5) As IEdmFile5
        Dim file = _vault.GetFileFromPath(filePath, folder)
        If file Is Nothing Then Throw New InvalidOperationException(String.Format("{0} is not in the vault.", filePath))
        Return file
    End Function

    Private Function Send(cmd As EdmCmd, data As EdmCmdData()) As EdmCmd
        If _addIn Is Nothing Then Throw New InvalidOperationException("No add-in is loaded.")
        cmd.mpoVault = _vault
        _addIn.OnCmd(cmd, data)
        Return cmd
    End Function

End Class

''' <summary>Keeps the menu commands and the command types an add-in registers.</summary>
Public Class HostCmdMgr
    Implements IEdmCmdMgr5

    Public ReadOnly Property Commands As New Dictionary(Of Integer, EdmTaskMenuCmd)
    Public ReadOnly Property Hooks As New List(Of EdmCmdType)

    Public Sub AddCmd(lCmdID As Integer, bsMenuString As String, Optional lEdmMenuFlags As Integer = 0, Optional bsStatusBarHelp As String = "", Optional bsToolbarToolTip As String = "", Optional lToolbarButtonIndex As Integer = -1, Optional lToolbarImageID As Integer = 0) Implements IEdmCmdMgr5.AddCmd
        Commands(lCmdID) = New EdmTaskMenuCmd With {.mlCmdID = lCmdID, .mbsMenuString = bsMenuString, .mlEdmMenuFlags = lEdmMenuFlags, .mbsStatusBarHelp = bsStatusBarHelp}
    End Sub

    Public Sub AddHook(eCmdType As EdmCmdType, Optional poExtra As Object = Nothing) Implements IEdmCmdMgr5.AddHook
        If Not Hooks.Contains(eCmdType) Then Hooks.Add(eCmdType)
    End Sub

End Class

''' <summary>
''' A task of the vault: its setup (flags, values, setup pages and menu commands the add-in sets) and, once launched,
''' its instance with its status.
''' </summary>
Public Class HostTask
    Implements IEdmTaskProperties, IEdmTaskInstance

    Private ReadOnly _values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly _name As String
    Private ReadOnly _taskGuid As String = Guid.NewGuid().ToString("B")
    Private ReadOnly _instanceGuid As String = Guid.NewGuid().ToString("B")

    Public Sub New(name As String)
        _name = name
    End Sub

    Public Property TaskFlags As Integer Implements IEdmTaskProperties.TaskFlags
    Public Property SetupPages As EdmTaskSetupPage() = {}
    Public Property MenuCmds As EdmTaskMenuCmd() = {}
    Public Property Status As EdmTaskStatus = EdmTaskStatus.EdmTaskStatus_Pending
    Public Property StatusMessage As String = String.Empty

    Public ReadOnly Property ID As Integer = 1 Implements IEdmTaskInstance.ID

    Public ReadOnly Property TaskName As String Implements IEdmTaskInstance.TaskName
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property TaskGUID As String Implements IEdmTaskInstance.TaskGUID
        Get
            Return _taskGuid
        End Get
    End Property

    Public ReadOnly Property InstanceGUID As String Implements IEdmTaskInstance.InstanceGUID
        Get
            Return _instanceGuid
        End Get
    End Property

    Public Function GetValEx(bsValName As String) As Object Implements IEdmTaskProperties.GetValEx, IEdmTaskInstance.GetValEx
        Dim value As Object = Nothing
        _values.TryGetValue(bsValName, value)
        Return value
    End Function

    Public Sub SetValEx(bsValName As String, oValue As Object) Implements IEdmTaskProperties.SetValEx, IEdmTaskInstance.SetValEx
        _values(bsValName) = oValue
    End Sub

    Public Sub SetSetupPages(ppoPages() As EdmTaskSetupPage) Implements IEdmTaskProperties.SetSetupPages
        SetupPages = ppoPages
    End Sub

    Public Sub SetMenuCmds(ppoCmds() As EdmTaskMenuCmd) Implements IEdmTaskProperties.SetMenuCmds
        MenuCmds = ppoCmds
    End Sub

    Public Sub SetStatus(eStatus As EdmTaskStatus, Optional lHRESULT As Integer = 0, Optional bsCustomMsg As String = "") Implements IEdmTaskInstance.SetStatus
        Status = eStatus
        StatusMessage = bsCustomMsg
    End Sub

End Class
