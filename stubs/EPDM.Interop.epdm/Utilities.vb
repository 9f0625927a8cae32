' Stand-in for the SOLIDWORKS PDM Professional (EPDM) interop (EPDM.Interop.epdm): serial numbers, templates,
' search and bills of materials, over the vault store (VaultStore.vb).
' A serial number's format is a .NET composite format with {0} for the counter, e.g. "PN-{0:00000}".
' A template creates its folders below the folder it runs in and sets that folder's listed card values.

Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions

Namespace EPDM.Interop.epdm

#Region "Serial numbers and templates"

    Friend Class EdmSerNoValue
        Implements IEdmSerNoValue

        Private ReadOnly _value As String

        Friend Sub New(value As String)
            _value = value
        End Sub

        Public ReadOnly Property Value As String Implements IEdmSerNoValue.Value
            Get
                Return _value
            End Get
        End Property
    End Class

    Friend Class EdmSerNoGen
        Implements IEdmSerNoGen7

        Private ReadOnly _owner As EdmVault5

        Friend Sub New(owner As EdmVault5)
            _owner = owner
        End Sub

        Public Sub GetSerialNumberNames(ByRef ppoRetNames As String()) Implements IEdmSerNoGen7.GetSerialNumberNames
            ppoRetNames = _owner.Data.SerialNumbers.Select(Function(n) n.Name).ToArray()
        End Sub

        ''' <summary>Hands out the generator's next value and counts it on.</summary>
        Public Function AllocSerNoValue(bsSerNoName As String, lParentWnd As Integer, bsPath As String, lFileID As Integer, lFolderID As Integer, lProjectID As Integer, lCurrentFolderID As Integer) As IEdmSerNoValue Implements IEdmSerNoGen7.AllocSerNoValue
            Dim s = _owner.Data
            SyncLock s.SyncRoot
                Dim generator = s.SerialNumbers.FirstOrDefault(Function(n) String.Equals(n.Name, bsSerNoName, StringComparison.OrdinalIgnoreCase))
                If generator Is Nothing Then Throw Fail(EdmErrors.ObjectNotFound, bsSerNoName)
                Dim value = String.Format(CultureInfo.InvariantCulture, generator.Format, generator.NextValue)
                generator.NextValue += 1
                s.Save()
                Return New EdmSerNoValue(value)
            End SyncLock
        End Function
    End Class

    Friend Class EdmTemplateObject
        Implements IEdmTemplate6

        Private ReadOnly _owner As EdmVault5
        Private ReadOnly _data As TemplateData

        Friend Sub New(owner As EdmVault5, data As TemplateData)
            _owner = owner
            _data = data
        End Sub

        Public Function GetMenuString() As String Implements IEdmTemplate5.GetMenuString
            Return If(String.IsNullOrEmpty(_data.Menu), _data.Name, _data.Menu)
        End Function

        Public Function Run(lParentWnd As Integer, lCurrentFolderID As Integer, Optional bRunNow As Boolean = True) As Object Implements IEdmTemplate5.Run
            Dim target = CType(_owner.GetObject(EdmObjectType.EdmObject_Folder, lCurrentFolderID), IEdmFolder5)
            For Each relative In _data.Folders
                Dim folder = target
                For Each part In relative.Split(New Char() {"/"c, "\"c}, StringSplitOptions.RemoveEmptyEntries)
                    folder = If(folder.GetSubFolder(part), folder.AddFolder(lParentWnd, part))
                Next
            Next
            Dim variables = CType(target, IEdmEnumeratorVariable5)
            For Each value In _data.FolderVariables
                Dim text As Object = value.Value
                variables.SetVar(value.Name, String.Empty, text)
            Next
            Return target
        End Function
    End Class

    Friend Class EdmTemplateMgr
        Implements IEdmTemplateMgr5

        Private ReadOnly _owner As EdmVault5

        Friend Sub New(owner As EdmVault5)
            _owner = owner
        End Sub

        Public Function GetFirstTemplatePosition() As IEdmPos5 Implements IEdmTemplateMgr5.GetFirstTemplatePosition
            Return New EdmPos(_owner.Data.Templates.Select(Function(t) CObj(New EdmTemplateObject(_owner, t))).ToList())
        End Function

        Public Function GetNextTemplate(poPos As IEdmPos5) As IEdmTemplate5 Implements IEdmTemplateMgr5.GetNextTemplate
            Return CType(EdmPos.TakeNext(poPos), IEdmTemplate5)
        End Function
    End Class

#End Region

#Region "Search"

    ''' <summary>
    ''' Finds files (by default) or folders below a start folder (default: the root; recursive by default).
    ''' File names match without case, with * or % for any text and ? for one character, else as a part of the
    ''' name. Conditions on card values match when any configuration's value satisfies them; BeginAND/BeginOR
    ''' open groups. The vault keeps no labels or state history, so a search for those finds nothing.
    ''' </summary>
    Friend Class EdmSearch
        Implements IEdmSearch8

        Private Class Condition
            Public IsOr As Boolean
            Public ReadOnly Children As New List(Of Condition)
            Public Variable As Object
            Public Value As Object
            Public [Operator] As EdmVarOp
            Public IsGroup As Boolean
        End Class

        Private ReadOnly _owner As EdmVault5
        Private ReadOnly _tokens As New Dictionary(Of EdmSearchToken, Object)
        Private ReadOnly _root As New Condition With {.IsGroup = True}
        Private ReadOnly _open As New Stack(Of Condition)
        Private _results As List(Of IEdmSearchResult5)
        Private _next As Integer

        Friend Sub New(owner As EdmVault5)
            _owner = owner
            _open.Push(_root)
        End Sub

        Public Sub SetToken(eToken As EdmSearchToken, oValue As Object) Implements IEdmSearch5.SetToken
            _tokens(eToken) = oValue
            _results = Nothing
        End Sub

        Public Sub AddVariable2(oVariableNameOrID As Object, oValue As Object, Optional eOperator As EdmVarOp = EdmVarOp.EdmVarOp_Equal) Implements IEdmSearch8.AddVariable2
            _open.Peek().Children.Add(New Condition With {.Variable = oVariableNameOrID, .Value = oValue, .Operator = eOperator})
            _results = Nothing
        End Sub

        Public Sub BeginAND() Implements IEdmSearch8.BeginAND
            OpenGroup(False)
        End Sub

        Public Sub BeginOR() Implements IEdmSearch8.BeginOR
            OpenGroup(True)
        End Sub

        Public Sub EndAND() Implements IEdmSearch8.EndAND
            If _open.Count > 1 Then _open.Pop()
        End Sub

        Public Sub EndOR() Implements IEdmSearch8.EndOR
            If _open.Count > 1 Then _open.Pop()
        End Sub

        Private Sub OpenGroup(isOr As Boolean)
            Dim group As New Condition With {.IsGroup = True, .IsOr = isOr}
            _open.Peek().Children.Add(group)
            _open.Push(group)
        End Sub

        Public Function GetFirstResult() As IEdmSearchResult5 Implements IEdmSearch5.GetFirstResult
            _results = Run()
            _next = 0
            Return GetNextResult()
        End Function

        Public Function GetNextResult() As IEdmSearchResult5 Implements IEdmSearch5.GetNextResult
            If _results Is Nothing OrElse _next >= _results.Count Then Return Nothing
            _next += 1
            Return _results(_next - 1)
        End Function

        Private Function Token(t As EdmSearchToken) As Object
            Dim value As Object = Nothing
            _tokens.TryGetValue(t, value)
            Return value
        End Function

        Private Function Flag(t As EdmSearchToken, fallback As Boolean) As Boolean
            Dim value = Token(t)
            If value Is Nothing Then Return fallback
            Return Convert.ToBoolean(value, CultureInfo.InvariantCulture)
        End Function

        Private Function Text(t As EdmSearchToken) As String
            Return Convert.ToString(Token(t), CultureInfo.InvariantCulture)
        End Function

        Private Function Moment(t As EdmSearchToken) As Date?
            Dim value = Token(t)
            If value Is Nothing Then Return Nothing
            Return Convert.ToDateTime(value, CultureInfo.InvariantCulture)
        End Function

        Private Function Run() As List(Of IEdmSearchResult5)
            Dim s = _owner.Data
            Dim results As New List(Of IEdmSearchResult5)
            Dim unmodelled = {EdmSearchToken.EdmSearchToken_LabelName, EdmSearchToken.EdmSearchToken_LabelAfter, EdmSearchToken.EdmSearchToken_LabelBefore,
                              EdmSearchToken.EdmSearchToken_LabelByUser, EdmSearchToken.EdmSearchToken_StateAfter, EdmSearchToken.EdmSearchToken_StateBefore,
                              EdmSearchToken.EdmSearchToken_StateByUser}
            If unmodelled.Any(Function(t) Token(t) IsNot Nothing AndAlso Not String.IsNullOrEmpty(Convert.ToString(Token(t), CultureInfo.InvariantCulture))) Then Return results
            If Flag(EdmSearchToken.EdmSearchToken_FindItems, False) AndAlso Not Flag(EdmSearchToken.EdmSearchToken_FindFiles, False) AndAlso Not Flag(EdmSearchToken.EdmSearchToken_FindFolders, False) Then Return results

            Dim startId = If(Token(EdmSearchToken.EdmSearchToken_FolderId) Is Nothing, s.Folders.First(Function(f) String.IsNullOrEmpty(f.RelativePath)).Id, Convert.ToInt32(Token(EdmSearchToken.EdmSearchToken_FolderId), CultureInfo.InvariantCulture))
            Dim start = s.FindFolder(startId)
            If start Is Nothing Then Return results
            Dim scope As New List(Of FolderData) From {start}
            If Flag(EdmSearchToken.EdmSearchToken_Recursive, True) Then
                Dim index = 0
                While index < scope.Count
                    scope.AddRange(s.SubFolders(scope(index)))
                    index += 1
                End While
            End If

            If Flag(EdmSearchToken.EdmSearchToken_FindFolders, False) Then
                For Each folder In scope.Where(Function(f) f IsNot start)
                    Dim name = folder.RelativePath.Substring(folder.RelativePath.LastIndexOf("/"c) + 1)
                    If NameMatches(name) AndAlso Matches(_root, folder.Vars) Then results.Add(New EdmSearchResultObject(_owner, folder))
                Next
            End If

            If Flag(EdmSearchToken.EdmSearchToken_FindFiles, True) Then
                For Each folder In scope
                    For Each file In s.Files.Where(Function(f) f.FolderIds.Contains(folder.Id))
                        If Not FileMatches(file) Then Continue For
                        If Flag(EdmSearchToken.EdmSearchToken_AllVersions, False) Then
                            For Each version In file.Versions.Where(Function(v) VersionMatches(file, v) AndAlso Matches(_root, v.Vars))
                                results.Add(New EdmSearchResultObject(_owner, file, folder.Id, version.No))
                            Next
                        ElseIf VersionMatches(file, file.Versions.FirstOrDefault(Function(v) v.No = file.CurrentVersion)) AndAlso Matches(_root, file.Vars) Then
                            results.Add(New EdmSearchResultObject(_owner, file, folder.Id, file.CurrentVersion))
                        End If
                    Next
                Next
            End If
            Return results
        End Function

        Private Function NameMatches(name As String) As Boolean
            Dim pattern = Text(EdmSearchToken.EdmSearchToken_FileName)
            If String.IsNullOrEmpty(pattern) Then Return True
            If pattern.IndexOfAny(New Char() {"*"c, "%"c, "?"c}) < 0 Then Return name.IndexOf(pattern, StringComparison.OrdinalIgnoreCase) >= 0
            Dim expression = "^" & Regex.Escape(pattern).Replace("\*", ".*").Replace("%", ".*").Replace("\?", ".") & "$"
            Return Regex.IsMatch(name, expression, RegexOptions.IgnoreCase)
        End Function

        Private Function FileMatches(file As FileData) As Boolean
            Dim s = _owner.Data
            If Not NameMatches(file.Name) Then Return False
            If Flag(EdmSearchToken.EdmSearchToken_Locked, False) AndAlso file.LockedBy = 0 Then Return False
            If Flag(EdmSearchToken.EdmSearchToken_Unlocked, False) AndAlso file.LockedBy <> 0 Then Return False
            Dim lockedBy = Text(EdmSearchToken.EdmSearchToken_LockedBy)
            If Not String.IsNullOrEmpty(lockedBy) Then
                Dim user = s.FindUser(file.LockedBy)
                If user Is Nothing OrElse Not String.Equals(user.Name, lockedBy, StringComparison.OrdinalIgnoreCase) Then Return False
            End If
            Dim state = s.FindState(file.StateId)
            If Token(EdmSearchToken.EdmSearchToken_StateId) IsNot Nothing AndAlso file.StateId <> Convert.ToInt32(Token(EdmSearchToken.EdmSearchToken_StateId), CultureInfo.InvariantCulture) Then Return False
            Dim stateName = Text(EdmSearchToken.EdmSearchToken_StateName)
            If Not String.IsNullOrEmpty(stateName) AndAlso (state Is Nothing OrElse Not String.Equals(state.Name, stateName, StringComparison.OrdinalIgnoreCase)) Then Return False
            Dim workflowName = Text(EdmSearchToken.EdmSearchToken_WorkflowName)
            If Not String.IsNullOrEmpty(workflowName) Then
                Dim workflow = If(state Is Nothing, Nothing, s.Workflows.FirstOrDefault(Function(w) w.Id = state.WorkflowId))
                If workflow Is Nothing OrElse Not String.Equals(workflow.Name, workflowName, StringComparison.OrdinalIgnoreCase) Then Return False
            End If
            If Not ContentMatches(file) Then Return False
            If Not HistoryMatches(file) Then Return False
            Return True
        End Function

        Private Function VersionMatches(file As FileData, version As VersionData) As Boolean
            Dim s = _owner.Data
            Dim comment = Text(EdmSearchToken.EdmSearchToken_VersionComment)
            Dim after = Moment(EdmSearchToken.EdmSearchToken_VersionAfter)
            Dim before = Moment(EdmSearchToken.EdmSearchToken_VersionBefore)
            Dim byUser = Text(EdmSearchToken.EdmSearchToken_VersionsByUser)
            If String.IsNullOrEmpty(comment) AndAlso Not after.HasValue AndAlso Not before.HasValue AndAlso String.IsNullOrEmpty(byUser) Then Return True
            If version Is Nothing Then Return False
            If Not String.IsNullOrEmpty(comment) AndAlso If(version.Comment, "").IndexOf(comment, StringComparison.OrdinalIgnoreCase) < 0 Then Return False
            If after.HasValue AndAlso version.Date <= after.Value Then Return False
            If before.HasValue AndAlso version.Date >= before.Value Then Return False
            If Not String.IsNullOrEmpty(byUser) Then
                Dim user = s.FindUser(version.UserId)
                If user Is Nothing OrElse Not String.Equals(user.Name, byUser, StringComparison.OrdinalIgnoreCase) Then Return False
            End If
            Return True
        End Function

        Private Function ContentMatches(file As FileData) As Boolean
            Dim content = Text(EdmSearchToken.EdmSearchToken_ContentText)
            If String.IsNullOrEmpty(content) Then Return True
            Dim local = _owner.Data.FileLocalPath(file, 0)
            If Not IO.File.Exists(local) Then Return False
            Dim body = IO.File.ReadAllText(local)
            Dim comparison = If(Flag(EdmSearchToken.EdmSearchToken_ContentTextExact, False), StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
            If Flag(EdmSearchToken.EdmSearchToken_ContentTextOr, False) Then
                Return content.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries).Any(Function(word) body.IndexOf(word, comparison) >= 0)
            End If
            Return body.IndexOf(content, comparison) >= 0
        End Function

        Private Function HistoryMatches(file As FileData) As Boolean
            Dim s = _owner.Data
            Dim history = Text(EdmSearchToken.EdmSearchToken_HistoryString)
            Dim after = Moment(EdmSearchToken.EdmSearchToken_HistoryStringAfter)
            Dim before = Moment(EdmSearchToken.EdmSearchToken_HistoryStringBefore)
            If String.IsNullOrEmpty(history) AndAlso Not after.HasValue AndAlso Not before.HasValue Then Return True
            Dim versions = file.Versions.Where(Function(v) (Not after.HasValue OrElse v.Date > after.Value) AndAlso (Not before.HasValue OrElse v.Date < before.Value)).ToList()
            If versions.Count = 0 Then Return False
            If String.IsNullOrEmpty(history) Then Return True
            Dim contains = Function(value As String) If(value, "").IndexOf(history, StringComparison.OrdinalIgnoreCase) >= 0
            Dim all = Not {EdmSearchToken.EdmSearchToken_HistoryString_Config, EdmSearchToken.EdmSearchToken_HistoryString_FileName, EdmSearchToken.EdmSearchToken_HistoryString_Labels,
                           EdmSearchToken.EdmSearchToken_HistoryString_Revision, EdmSearchToken.EdmSearchToken_HistoryString_State, EdmSearchToken.EdmSearchToken_HistoryString_VariableVal,
                           EdmSearchToken.EdmSearchToken_HistoryString_Version}.Any(Function(t) Flag(t, False))
            If (all OrElse Flag(EdmSearchToken.EdmSearchToken_HistoryString_FileName, False)) AndAlso contains(file.Name) Then Return True
            If (all OrElse Flag(EdmSearchToken.EdmSearchToken_HistoryString_Version, False)) AndAlso versions.Any(Function(v) contains(v.Comment)) Then Return True
            If (all OrElse Flag(EdmSearchToken.EdmSearchToken_HistoryString_Revision, False)) AndAlso versions.Any(Function(v) contains(v.Revision)) Then Return True
            If (all OrElse Flag(EdmSearchToken.EdmSearchToken_HistoryString_Config, False)) AndAlso versions.Any(Function(v) v.Configurations.Any(Function(c) contains(c))) Then Return True
            If (all OrElse Flag(EdmSearchToken.EdmSearchToken_HistoryString_VariableVal, False)) AndAlso versions.Any(Function(v) v.Vars.Any(Function(x) contains(x.Value))) Then Return True
            If (all OrElse Flag(EdmSearchToken.EdmSearchToken_HistoryString_State, False)) Then
                Dim state = s.FindState(file.StateId)
                If state IsNot Nothing AndAlso contains(state.Name) Then Return True
            End If
            Return False
        End Function

        Private Function Matches(condition As Condition, vars As List(Of VarValue)) As Boolean
            If condition.IsGroup Then
                If condition.Children.Count = 0 Then Return True
                If condition.IsOr Then Return condition.Children.Any(Function(c) Matches(c, vars))
                Return condition.Children.All(Function(c) Matches(c, vars))
            End If
            Dim variable = _owner.Data.FindVariable(condition.Variable)
            If variable Is Nothing Then Return False
            Dim values = vars.Where(Function(v) String.Equals(v.Name, variable.Name, StringComparison.OrdinalIgnoreCase)).Select(Function(v) v.Value).ToList()
            Dim expected = Convert.ToString(condition.Value, CultureInfo.InvariantCulture)
            Select Case condition.Operator
                Case EdmVarOp.EdmVarOp_NotEqual, EdmVarOp.EdmVarOp_NotContain, EdmVarOp.EdmVarOp_NumNotEqual, EdmVarOp.EdmVarOp_DateNotEqual
                    If values.Count = 0 Then Return True
            End Select
            Return values.Any(Function(v) Compare(v, expected, condition.Operator))
        End Function

        Private Shared Function Compare(actual As String, expected As String, op As EdmVarOp) As Boolean
            actual = If(actual, "")
            Select Case op
                Case EdmVarOp.EdmVarOp_Equal : Return String.Equals(actual, expected, StringComparison.OrdinalIgnoreCase)
                Case EdmVarOp.EdmVarOp_NotEqual : Return Not String.Equals(actual, expected, StringComparison.OrdinalIgnoreCase)
                Case EdmVarOp.EdmVarOp_Less : Return String.Compare(actual, expected, StringComparison.OrdinalIgnoreCase) < 0
                Case EdmVarOp.EdmVarOp_Greater : Return String.Compare(actual, expected, StringComparison.OrdinalIgnoreCase) > 0
                Case EdmVarOp.EdmVarOp_LessEqual : Return String.Compare(actual, expected, StringComparison.OrdinalIgnoreCase) <= 0
                Case EdmVarOp.EdmVarOp_GreaterEqual : Return String.Compare(actual, expected, StringComparison.OrdinalIgnoreCase) >= 0
                Case EdmVarOp.EdmVarOp_Contain : Return actual.IndexOf(expected, StringComparison.OrdinalIgnoreCase) >= 0
                Case EdmVarOp.EdmVarOp_NotContain : Return actual.IndexOf(expected, StringComparison.OrdinalIgnoreCase) < 0
            End Select
            Dim a, e As Double
            Select Case op
                Case EdmVarOp.EdmVarOp_NumEqual, EdmVarOp.EdmVarOp_NumNotEqual, EdmVarOp.EdmVarOp_NumLess, EdmVarOp.EdmVarOp_NumGreater, EdmVarOp.EdmVarOp_NumLessEqual, EdmVarOp.EdmVarOp_NumGreaterEqual
                    If Not Double.TryParse(actual, NumberStyles.Float, CultureInfo.InvariantCulture, a) OrElse Not Double.TryParse(expected, NumberStyles.Float, CultureInfo.InvariantCulture, e) Then Return False
                Case Else
                    Dim da, de As Date
                    If Not Date.TryParse(actual, CultureInfo.InvariantCulture, DateTimeStyles.None, da) OrElse Not Date.TryParse(expected, CultureInfo.InvariantCulture, DateTimeStyles.None, de) Then Return False
                    a = da.Ticks
                    e = de.Ticks
            End Select
            Select Case op
                Case EdmVarOp.EdmVarOp_NumEqual, EdmVarOp.EdmVarOp_DateEqual : Return a = e
                Case EdmVarOp.EdmVarOp_NumNotEqual, EdmVarOp.EdmVarOp_DateNotEqual : Return a <> e
                Case EdmVarOp.EdmVarOp_NumLess, EdmVarOp.EdmVarOp_DateLess : Return a < e
                Case EdmVarOp.EdmVarOp_NumGreater, EdmVarOp.EdmVarOp_DateGreater : Return a > e
                Case EdmVarOp.EdmVarOp_NumLessEqual, EdmVarOp.EdmVarOp_DateLessEqual : Return a <= e
                Case EdmVarOp.EdmVarOp_NumGreaterEqual, EdmVarOp.EdmVarOp_DateGreaterEqual : Return a >= e
            End Select
            Return False
        End Function
    End Class

    Friend Class EdmSearchResultObject
        Inherits EdmObjectBase
        Implements IEdmSearchResult5

        Private ReadOnly _file As FileData
        Private ReadOnly _folder As FolderData
        Private ReadOnly _folderId As Integer
        Private ReadOnly _version As Integer

        Friend Sub New(owner As EdmVault5, file As FileData, folderId As Integer, version As Integer)
            MyBase.New(owner)
            _file = file
            _folderId = folderId
            _version = version
        End Sub

        Friend Sub New(owner As EdmVault5, folder As FolderData)
            MyBase.New(owner)
            _folder = folder
            Dim parent = owner.Data.ParentFolderOf(folder)
            _folderId = If(parent Is Nothing, 0, parent.Id)
        End Sub

        Public Overrides ReadOnly Property ID As Integer
            Get
                Return If(_file Is Nothing, _folder.Id, _file.Id)
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                If _file IsNot Nothing Then Return _file.Name
                Return _folder.RelativePath.Substring(_folder.RelativePath.LastIndexOf("/"c) + 1)
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType As EdmObjectType
            Get
                Return If(_file Is Nothing, EdmObjectType.EdmObject_Folder, EdmObjectType.EdmObject_File)
            End Get
        End Property

        Public ReadOnly Property Path As String Implements IEdmSearchResult5.Path
            Get
                Return If(_file Is Nothing, Store.FolderPath(_folder), Store.FileLocalPath(_file, _folderId))
            End Get
        End Property

        Public ReadOnly Property Version As Integer Implements IEdmSearchResult5.Version
            Get
                Return _version
            End Get
        End Property

        Public ReadOnly Property ParentFolderID As Integer Implements IEdmSearchResult5.ParentFolderID
            Get
                Return _folderId
            End Get
        End Property

        Public ReadOnly Property StateName As String Implements IEdmSearchResult5.StateName
            Get
                If _file Is Nothing Then Return String.Empty
                Dim state = Store.FindState(_file.StateId)
                Return If(state Is Nothing, String.Empty, state.Name)
            End Get
        End Property

        Public ReadOnly Property LockedByUserName As String Implements IEdmSearchResult5.LockedByUserName
            Get
                If _file Is Nothing Then Return String.Empty
                Dim user = Store.FindUser(_file.LockedBy)
                Return If(user Is Nothing, String.Empty, user.Name)
            End Get
        End Property

        Public ReadOnly Property LockedOnComputer As String Implements IEdmSearchResult5.LockedOnComputer
            Get
                Return If(_file Is Nothing, String.Empty, If(_file.LockedOn, String.Empty))
            End Get
        End Property

        Public ReadOnly Property LockPath As String Implements IEdmSearchResult5.LockPath
            Get
                Return If(_file Is Nothing, String.Empty, If(_file.LockPath, String.Empty))
            End Get
        End Property

        ''' <summary>Size of the version found in the archive, else of the local copy.</summary>
        Public ReadOnly Property FileSize As Integer Implements IEdmSearchResult5.FileSize
            Get
                If _file Is Nothing Then Return 0
                Dim archive = Store.ArchivePath(_file.Id, _version)
                If IO.File.Exists(archive) Then Return CInt(New FileInfo(archive).Length)
                Dim local = Store.FileLocalPath(_file, _folderId)
                Return If(IO.File.Exists(local), CInt(New FileInfo(local).Length), 0)
            End Get
        End Property

        Public ReadOnly Property FileDate As Object Implements IEdmSearchResult5.FileDate
            Get
                If _file Is Nothing Then Return Nothing
                Dim version = _file.Versions.FirstOrDefault(Function(v) v.No = _version)
                If version IsNot Nothing Then Return version.Date
                Dim local = Store.FileLocalPath(_file, _folderId)
                Return If(IO.File.Exists(local), CObj(IO.File.GetLastWriteTime(local)), Nothing)
            End Get
        End Property
    End Class

#End Region

#Region "Bills of materials"

    Friend Class EdmBomObject
        Inherits EdmObjectBase
        Implements EdmBom

        Private ReadOnly _data As BomData

        Friend Sub New(owner As EdmVault5, data As BomData)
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
                Return EdmObjectType.EdmObject_BOM
            End Get
        End Property

        ''' <summary>The given version, or the latest for 0; Nothing when the bill has no such version.</summary>
        Public Function GetView(lVersionNo As Integer) As IEdmBomView Implements IEdmBom.GetView
            Dim version = If(lVersionNo <= 0, _data.Versions.OrderByDescending(Function(v) v.No).FirstOrDefault(), _data.Versions.FirstOrDefault(Function(v) v.No = lVersionNo))
            If version Is Nothing Then Return Nothing
            Return New EdmBomViewObject(version.Columns, version.Rows)
        End Function

        Public Sub GetVersions(ByRef ppoVersions As EdmBomVersion()) Implements IEdmBom.GetVersions
            ppoVersions = _data.Versions.Select(Function(v) New EdmBomVersion With {.mlVersion = v.No, .moDate = v.Date, .mbsComment = v.Comment}).ToArray()
        End Sub
    End Class

    Friend Class EdmBomViewObject
        Implements IEdmBomView

        Private ReadOnly _columns As List(Of BomColumnData)
        Private ReadOnly _rows As List(Of BomRowData)

        Friend Sub New(columns As IEnumerable(Of BomColumnData), rows As IEnumerable(Of BomRowData))
            _columns = columns.ToList()
            _rows = rows.ToList()
        End Sub

        Public Sub GetColumns(ByRef ppoColumns As EdmBomColumn()) Implements IEdmBomView.GetColumns
            ppoColumns = _columns.Select(Function(c) New EdmBomColumn With {.mlColumnID = c.Id, .mbsCaption = c.Caption, .mlVariableID = c.VariableId}).ToArray()
        End Sub

        Public Sub GetRows(ByRef ppoRows As Object()) Implements IEdmBomView.GetRows
            ppoRows = _rows.Select(Function(r) CObj(New EdmBomCellObject(_columns, r))).ToArray()
        End Sub
    End Class

    Friend Class EdmBomCellObject
        Implements IEdmBomCell

        Private ReadOnly _columns As List(Of BomColumnData)
        Private ReadOnly _row As BomRowData

        Friend Sub New(columns As List(Of BomColumnData), row As BomRowData)
            _columns = columns
            _row = row
        End Sub

        Public Function GetTreeLevel() As Integer Implements IEdmBomCell.GetTreeLevel
            Return _row.Level
        End Function

        Public Function GetPathName() As String Implements IEdmBomCell.GetPathName
            Return If(_row.Path, String.Empty)
        End Function

        Public Sub GetVar(lVariableID As Integer, lColumnType As Integer, ByRef poValue As Object, ByRef poComputedValue As Object, ByRef pbsConfiguration As String, ByRef pbReadOnly As Boolean) Implements IEdmBomCell.GetVar
            Dim column = _columns.FirstOrDefault(Function(c) c.VariableId = lVariableID)
            Dim value As String = Nothing
            If column IsNot Nothing Then _row.Cells.TryGetValue(column.Id, value)
            poValue = value
            poComputedValue = value
            pbsConfiguration = String.Empty
            pbReadOnly = True
        End Sub
    End Class

#End Region

End Namespace
