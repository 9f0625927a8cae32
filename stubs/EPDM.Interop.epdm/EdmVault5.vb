' Stand-in for the SOLIDWORKS PDM Professional (EPDM) interop (EPDM.Interop.epdm): the vault object
' (ProgId "ConisioLib.EdmVault"). It logs in to a local view listed in the views file (see VaultStore.vb):
' Login checks the user name and password the vault holds; LoginAuto logs in as the vault user named like the
' Windows user, else as the vault user marked autoLogin.

Imports System.IO
Imports System.Runtime.InteropServices

Namespace EPDM.Interop.epdm

    <ComVisible(True), Guid("5C3E7A10-2F4B-4D8C-A1E9-3B6F0D2C8E11"), ProgId("ConisioLib.EdmVault"), ClassInterface(ClassInterfaceType.None)>
    Public Class EdmVault5
        Implements IEdmVault21, IEdmUserMgr5

        Private Shared ReadOnly _loggedInVaults As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        Private _view As ViewData
        Private _data As VaultData
        Private _userId As Integer

        Friend ReadOnly Property Data As VaultData
            Get
                If _data Is Nothing OrElse _userId = 0 Then Throw Fail(EdmErrors.NotLoggedIn, String.Empty)
                Return _data
            End Get
        End Property

        Friend ReadOnly Property UserId As Integer
            Get
                Return _userId
            End Get
        End Property

        Public ReadOnly Property Name As String Implements IEdmVault5.Name
            Get
                Return If(_view Is Nothing, String.Empty, _view.VaultName)
            End Get
        End Property

        Public ReadOnly Property RootFolderPath As String Implements IEdmVault5.RootFolderPath
            Get
                Return Data.Root
            End Get
        End Property

        Public ReadOnly Property RootFolder As IEdmFolder5 Implements IEdmVault5.RootFolder
            Get
                Return New EdmFolderObject(Me, Data.Folders.First(Function(f) String.IsNullOrEmpty(f.RelativePath)))
            End Get
        End Property

        Public ReadOnly Property IsLoggedIn As Boolean Implements IEdmVault5.IsLoggedIn
            Get
                Return _userId <> 0
            End Get
        End Property

        Public Property SilentMode As Boolean Implements IEdmVault5.SilentMode

        Public ReadOnly Property Language As Integer Implements IEdmVault5.Language
            Get
                Return Globalization.CultureInfo.CurrentUICulture.LCID
            End Get
        End Property

        Public Sub Login(bsUserName As String, bsPassword As String, bsVaultName As String) Implements IEdmVault5.Login
            Dim view = OpenView(bsVaultName)
            Dim data = VaultData.Open(view.Path)
            Dim user = data.Users.FirstOrDefault(Function(u) String.Equals(u.Name, bsUserName, StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(If(u.Password, ""), If(bsPassword, ""), StringComparison.Ordinal))
            If user Is Nothing Then Throw Fail(EdmErrors.LoginFailed, bsUserName)
            SetLogin(view, data, user)
        End Sub

        Public Sub LoginAuto(bsVaultName As String, lParentWnd As Integer) Implements IEdmVault5.LoginAuto
            Dim view = OpenView(bsVaultName)
            Dim data = VaultData.Open(view.Path)
            Dim user = data.Users.FirstOrDefault(Function(u) String.Equals(u.Name, Environment.UserName, StringComparison.OrdinalIgnoreCase))
            If user Is Nothing Then user = data.Users.FirstOrDefault(Function(u) u.AutoLogin)
            If user Is Nothing Then Throw Fail(EdmErrors.LoginFailed, Environment.UserName)
            SetLogin(view, data, user)
        End Sub

        Private Shared Function OpenView(vaultName As String) As ViewData
            Dim view = ViewData.Find(vaultName)
            If view Is Nothing Then Throw Fail(EdmErrors.UnknownVault, vaultName)
            Return view
        End Function

        Private Sub SetLogin(view As ViewData, data As VaultData, user As UserData)
            _view = view
            _data = data
            _userId = user.Id
            SyncLock _loggedInVaults
                _loggedInVaults.Add(view.VaultName)
            End SyncLock
        End Sub

        Public Function GetObject(eType As EdmObjectType, lObjectID As Integer) As IEdmObject5 Implements IEdmVault5.GetObject
            Dim d = Data
            Dim result As IEdmObject5 = Nothing
            Select Case eType
                Case EdmObjectType.EdmObject_File
                    Dim f = d.FindFile(lObjectID)
                    If f IsNot Nothing Then result = New EdmFileObject(Me, f)
                Case EdmObjectType.EdmObject_Folder
                    Dim f = d.FindFolder(lObjectID)
                    If f IsNot Nothing Then result = New EdmFolderObject(Me, f)
                Case EdmObjectType.EdmObject_User
                    Dim u = d.FindUser(lObjectID)
                    If u IsNot Nothing Then result = New EdmUserObject(Me, u)
                Case EdmObjectType.EdmObject_Variable
                    Dim v = d.FindVariable(lObjectID)
                    If v IsNot Nothing Then result = New EdmVariableObject(Me, v)
                Case EdmObjectType.EdmObject_Workflow
                    Dim w = d.Workflows.FirstOrDefault(Function(x) x.Id = lObjectID)
                    If w IsNot Nothing Then result = New EdmWorkflowObject(Me, w)
                Case EdmObjectType.EdmObject_State
                    Dim s = d.FindState(lObjectID)
                    If s IsNot Nothing Then result = New EdmStateObject(Me, s)
                Case EdmObjectType.EdmObject_Transition
                    Dim t = d.FindTransition(lObjectID)
                    If t IsNot Nothing Then result = New EdmTransitionObject(Me, t)
                Case EdmObjectType.EdmObject_BOM
                    Dim b = d.Boms.FirstOrDefault(Function(x) x.Id = lObjectID)
                    If b IsNot Nothing Then result = New EdmBomObject(Me, b)
            End Select
            If result Is Nothing Then Throw Fail(EdmErrors.ObjectNotFound, String.Format("{0} {1}", eType, lObjectID))
            Return result
        End Function

        Public Function GetFileFromPath(bsPath As String, ByRef ppoRetParentFolder As IEdmFolder5) As IEdmFile5 Implements IEdmVault5.GetFileFromPath
            ppoRetParentFolder = Nothing
            Dim folder = Data.FolderFromPath(Path.GetDirectoryName(Path.GetFullPath(bsPath)))
            If folder Is Nothing Then Return Nothing
            Dim name = Path.GetFileName(bsPath)
            Dim file = Data.Files.FirstOrDefault(Function(f) f.FolderIds.Contains(folder.Id) AndAlso String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
            If file Is Nothing Then Return Nothing
            ppoRetParentFolder = New EdmFolderObject(Me, folder)
            Return New EdmFileObject(Me, file)
        End Function

        Public Function GetFolderFromPath(bsPath As String) As IEdmFolder5 Implements IEdmVault5.GetFolderFromPath
            Dim folder = Data.FolderFromPath(bsPath)
            If folder Is Nothing Then Return Nothing
            Return New EdmFolderObject(Me, folder)
        End Function

        Public Function CreateUtility(eType As EdmUtility) As Object Implements IEdmVault5.CreateUtility
            Dim d = Data
            Select Case eType
                Case EdmUtility.EdmUtil_BatchUpdate
                    Return New EdmBatchUpdate(Me)
                Case EdmUtility.EdmUtil_SerNo
                    Return New EdmSerNoGen(Me)
                Case EdmUtility.EdmUtil_TemplateMgr
                    Return New EdmTemplateMgr(Me)
                Case EdmUtility.EdmUtil_VariableMgr
                    Return New EdmVariableMgr(Me)
            End Select
            Throw Fail(EdmErrors.ObjectNotFound, eType.ToString())
        End Function

        Public Function CreateSearch() As IEdmSearch5 Implements IEdmVault5.CreateSearch
            Dim d = Data
            Return New EdmSearch(Me)
        End Function

        ''' <summary>No one is there to answer: the message is traced and the box's default button is the answer.</summary>
        Public Function MsgBox(lParentWnd As Integer, bsMsg As String, Optional eType As EdmMBoxType = EdmMBoxType.EdmMbt_OKOnly, Optional bsCaption As String = "") As EdmMBoxResult Implements IEdmVault5.MsgBox
            Trace.WriteLine(String.Format("{0}: {1}", bsCaption, bsMsg))
            Select Case eType
                Case EdmMBoxType.EdmMbt_AbortRetryIgnore
                    Return EdmMBoxResult.EdmMbr_Abort
                Case EdmMBoxType.EdmMbt_YesNo, EdmMBoxType.EdmMbt_YesNoCancel
                    Return EdmMBoxResult.EdmMbr_Yes
                Case EdmMBoxType.EdmMbt_RetryCancel
                    Return EdmMBoxResult.EdmMbr_Retry
                Case Else
                    Return EdmMBoxResult.EdmMbr_Ok
            End Select
        End Function

        Public Sub GetErrorString(lErrorCode As Integer, ByRef pbsErrorName As String, ByRef pbsErrorDesc As String) Implements IEdmVault5.GetErrorString
            pbsErrorDesc = EdmErrors.Describe(lErrorCode, pbsErrorName)
        End Sub

        Public Sub GetVaultViews(ByRef ppoViews As EdmViewInfo(), Optional bOnlyLoggedIn As Boolean = False) Implements IEdmVault5.GetVaultViews
            Dim views As New List(Of EdmViewInfo)
            SyncLock _loggedInVaults
                For Each v In ViewData.ReadAll()
                    Dim loggedIn = _loggedInVaults.Contains(v.VaultName)
                    If bOnlyLoggedIn AndAlso Not loggedIn Then Continue For
                    views.Add(New EdmViewInfo With {.mbsVaultName = v.VaultName, .mbsVaultID = v.VaultId, .mbsViewID = v.ViewId, .mbsPath = v.Path, .mbLoggedIn = If(loggedIn, 1, 0)})
                Next
            End SyncLock
            ppoViews = views.ToArray()
        End Sub

#Region "IEdmUserMgr5"

        Public Function GetLoggedInUser() As IEdmUser5 Implements IEdmUserMgr5.GetLoggedInUser
            Return New EdmUserObject(Me, Data.FindUser(_userId))
        End Function

        Public Function GetUser(oNameOrID As Object) As IEdmUser5 Implements IEdmUserMgr5.GetUser
            Dim user As UserData
            If TypeOf oNameOrID Is String Then
                user = Data.Users.FirstOrDefault(Function(u) String.Equals(u.Name, CStr(oNameOrID), StringComparison.OrdinalIgnoreCase))
            Else
                user = Data.FindUser(Convert.ToInt32(oNameOrID))
            End If
            If user Is Nothing Then Return Nothing
            Return New EdmUserObject(Me, user)
        End Function

        Public Function GetFirstUserPosition() As IEdmPos5 Implements IEdmUserMgr5.GetFirstUserPosition
            Return New EdmPos(Data.Users.Select(Function(u) CObj(New EdmUserObject(Me, u))).ToList())
        End Function

        Public Function GetNextUser(poPos As IEdmPos5) As IEdmUser5 Implements IEdmUserMgr5.GetNextUser
            Return CType(EdmPos.TakeNext(poPos), IEdmUser5)
        End Function

#End Region

    End Class

End Namespace
