Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports EPDM.Interop.epdm
Imports EpdmHost
Imports SolbeLia.SolidWorks.EpdmAddin
Imports SolbeLia.SolidWorks.EpdmAddin.ObveVikService
Imports Xunit

Public Class AddinTests

    Private Shared Function Hidden(Of T)(addIn As Object, name As String) As T
        Return CType(addIn.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(addIn), T)
    End Function

    ''' <summary>Job 3: the administrator generates the add-in class for one vault.</summary>
    <Fact>
    Public Sub GeneratedAddInServesTheProfileOfItsVaultOnThePortGiven()
        Dim results = TestVault.Generated

        Assert.False(results.Errors.HasErrors, String.Join(Environment.NewLine, results.Output.Cast(Of String)()))
        Dim addInType = Assembly.LoadFrom(results.PathToAssembly).GetType("SolbeLia.SolidWorks.EpdmAddin.VaultAddIn", True)
        Assert.Equal("3F2504E0-4F89-41D3-9A0C-0305E82C3301", addInType.Assembly.GetCustomAttribute(Of GuidAttribute)().Value)
        Dim addIn = Activator.CreateInstance(addInType)
        Assert.IsAssignableFrom(Of AddinBase)(addIn)
        Assert.True(Hidden(Of Boolean)(addIn, "IsVaultProfile"))
        Assert.Equal(Path.DirectorySeparatorChar & Path.Combine("Profiles", "profile.xml"), Hidden(Of String)(addIn, "ProfilePath"))
        Assert.Equal(TestVault.ServicePort, Hidden(Of Integer)(addIn, "ServicePort"))
        Assert.True(File.Exists(Path.Combine(TestVault.AddInFolder, "SolbeLia.SolidWorks.EpdmAddin.dll")))
        Assert.True(File.Exists(Path.Combine(TestVault.AddInFolder, "SolbeLia.SolidWorks.EpdmAddinUserInterface.dll")))
    End Sub

    ''' <summary>
    ''' Job 1: the vault loads the generated add-in. Installed but switched off on this workstation, it registers its
    ''' Settings command under administration and nothing else; a client older than version 15 refuses it.
    ''' </summary>
    <Fact>
    Public Sub VaultLoadsTheAddInAndAnOlderClientRefusesIt()
        TestVault.SetServiceSettings("Disabled", "True", "ShowDisabledWarning", "False")

        Dim host As New VaultHost(TestVault.VaultName, New Version(30, 0))
        Assert.True(host.Load(VaultHost.CreateAddIn(TestVault.Generated.PathToAssembly)))

        Assert.Equal(15, host.Info.mlRequiredVersionMajor)
        Dim settings = Assert.Single(host.CmdMgr.Commands.Values)
        Assert.Equal("Settings", settings.mbsMenuString)
        Assert.Equal(CInt(EdmMenuFlags.EdmMenu_Administration), settings.mlEdmMenuFlags)
        Assert.Empty(host.CmdMgr.Hooks)

        Dim older As New VaultHost(TestVault.VaultName, New Version(14, 9))
        Assert.False(older.Load(VaultHost.CreateAddIn(TestVault.Generated.PathToAssembly)))
        Assert.Null(older.CmdMgr)
    End Sub

    ''' <summary>A task set up earlier that runs where the add-in is switched off fails, and the vault is told so.</summary>
    <Fact>
    Public Sub DisabledAddInFailsTheTaskRunItIsGiven()
        TestVault.SetServiceSettings("Disabled", "True", "ShowDisabledWarning", "False")
        Dim host As New VaultHost(TestVault.VaultName, New Version(30, 0))
        Dim addIn = VaultHost.CreateAddIn(TestVault.Generated.PathToAssembly)
        host.Load(addIn)
        Dim task As New HostTask("ObveVik task")
        task.SetValEx(AddinBase.TaskPropertyNames.TaskDefinitionId, "Export")

        Dim cmd As New EdmCmd With {.meCmdType = EdmCmdType.EdmCmd_TaskRun, .mpoVault = host.Vault, .mpoExtra = task}
        addIn.OnCmd(cmd, {New EdmCmdData With {.mlObjectID1 = 21, .mlObjectID2 = 4}})

        Assert.Equal(1, cmd.mbCancel)
        Assert.Equal(EdmTaskStatus.EdmTaskStat_DoneFailed, task.Status)
        Assert.Equal("Add-in is in DISABLED mode.", task.StatusMessage)
    End Sub

    ''' <summary>What the service is sent for a state change: the file as the vault holds it, the transition, the new state and the node's child and parent files.</summary>
    <Fact>
    Public Sub StateChangeDataCarryTheFileTransitionAndNewState()
        Dim vault As New EdmVault5()
        vault.LoginAuto(TestVault.VaultName, 0)
        Dim cmd As New EdmCmd With {.meCmdType = EdmCmdType.EdmCmd_PreState, .mpoVault = vault, .mpoExtra = New Node()}
        Dim data = {New EdmCmdData With {.mlObjectID1 = 21, .mlObjectID2 = 4, .mlObjectID3 = 13, .mlObjectID4 = 2, .mbsStrData2 = "Released", .mlLongData1 = 11, .mlLongData2 = 12}}

        Dim parsed = Assert.Single(CommandDataFactory.Parse(cmd, data))

        Dim value = Function(t As CommandVariableType) parsed.Variables.Single(Function(v) v.Type = t).Value
        Assert.Equal(TestVault.PartPath, value(CommandVariableType.FilePath))
        Assert.Equal("a.sldprt", value(CommandVariableType.FileName))
        Assert.Equal("13", value(CommandVariableType.TransitionId))
        Assert.Equal("Released", value(CommandVariableType.DestinationStateName))
        Dim values = Function(t As CommandVariableType) parsed.Variables.Where(Function(v) v.Type = t).Select(Function(v) v.Value)
        Assert.Equal({"30", "31"}, values(CommandVariableType.ChildFileId))
        Assert.Equal({"40"}, values(CommandVariableType.ParentFileId))
    End Sub

    Private Class Node
        Implements IEdmCmdNode
        Public Function GetProperty(eProperty As EdmCmdNodeProp, Optional oDefault As Object = Nothing) As Object Implements IEdmCmdNode.GetProperty
            Return If(CInt(eProperty) = 1, CObj(True), If(CInt(eProperty) = 2, {30, 31}, {40}))
        End Function
    End Class

    ''' <summary>A hook limited to one transition takes that transition's state change and no other.</summary>
    <Fact>
    Public Sub HookOnATransitionTakesOnlyThatTransition()
        Dim hook = HookWrapper.Create(New HookDefinition With {.Id = "Release", .Type = New CommandType With {
            .CommandId = EdmCmdType.EdmCmd_PreState, .Conditions = {New EpdmVaultTransition With {.Id = 13}}}})
        Dim release = New CommandData With {.Variables = {New CommandVariable With {.Type = CommandVariableType.TransitionId, .Value = "13"}}}
        Dim other = New CommandData With {.Variables = {New CommandVariable With {.Type = CommandVariableType.TransitionId, .Value = "14"}}}

        Assert.True(hook.IsValid(EdmCmdType.EdmCmd_PreState, release, Nothing))
        Assert.False(hook.IsValid(EdmCmdType.EdmCmd_PostState, release, Nothing))
        Assert.False(hook.IsValid(EdmCmdType.EdmCmd_PreState, other, Nothing))
    End Sub

    ''' <summary>A hook on a folder and its subfolders takes a file below that folder and not a file elsewhere.</summary>
    <Fact>
    Public Sub HookOnAFolderTakesOnlyFilesBelowThatFolder()
        Dim vault As New EdmVault5()
        vault.LoginAuto(TestVault.VaultName, 0)
        Dim hookOn = Function(folderId As Integer) HookWrapper.Create(New HookDefinition With {.Id = "Folder", .Type = New CommandType With {
            .CommandId = EdmCmdType.EdmCmd_PreState, .Conditions = {New EpdmVaultFolder With {.Id = folderId, .IncludeSubFolders = True}}}})
        Dim part = New CommandData With {.Variables = {
            New CommandVariable With {.Type = CommandVariableType.ParentFolderId, .Value = "4"},
            New CommandVariable With {.Type = CommandVariableType.FilePath, .Value = TestVault.PartPath}}}

        Assert.True(hookOn(4).IsValid(EdmCmdType.EdmCmd_PreState, part, vault))
        Assert.False(hookOn(3).IsValid(EdmCmdType.EdmCmd_PreState, part, vault))
    End Sub

    ''' <summary>A profile counts as the vault's only inside the view's folder, whatever the letter case.</summary>
    <Fact>
    Public Sub VaultProfileIsOneInsideTheViewFolder()
        Assert.True(VaultHelper.IsVaultProfile(TestVault.ProfilePath.ToUpperInvariant()))
        Assert.False(VaultHelper.IsVaultProfile(TestVault.View & "2" & TestVault.ProfilePath.Substring(TestVault.View.Length)))
    End Sub

End Class
