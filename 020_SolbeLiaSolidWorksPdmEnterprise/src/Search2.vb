' Runs a PDM search against a vault and returns its hits as a list of SearchResult. Execute
' creates a fresh IEdmSearch8 and fills it in two passes. First, every property tagged with a
' SearchToken attribute that holds a value becomes a token. Then the optional Variables tree is
' added as nested AND/OR groups of variable conditions. All conditions are set before the first
' result is requested. Results are then walked one by one, and repeated file hits are dropped.
Imports EPDM.Interop.epdm

<CLSCompliant(False)>
Public Class Search2

    ''' <summary>
    ''' Set only by the constructor. Execute reads its Vault15 to create each search.
    ''' </summary>
    Private _vault As Vault

    Public Sub New(ByVal vault As Vault)
        _vault = vault
    End Sub

    ''' <summary>
    ''' Unlike the nullable properties, this defaults to False rather than Nothing. CreateTokens
    ''' therefore always sends it, as False, unless a caller sets it.
    ''' </summary>
    <SearchToken(EdmSearchToken.EdmSearchToken_AllVersions)>
    Public Property AllVersions As Boolean = False

    <SearchToken(EdmSearchToken.EdmSearchToken_ContentText)>
    Public Property ContentText As String

    <SearchToken(EdmSearchToken.EdmSearchToken_ContentTextExact)>
    Public Property ContentTextExact As Boolean?

    <SearchToken(EdmSearchToken.EdmSearchToken_ContentTextInBody)>
    Public Property ContentTextInBody As Boolean?

    <SearchToken(EdmSearchToken.EdmSearchToken_ContentTextInProperties)>
    Public Property ContentTextInProperties As Boolean?

    <SearchToken(EdmSearchToken.EdmSearchToken_ContentTextOr)>
    Public Property ContentTextOr As Boolean?

    <SearchToken(EdmSearchToken.EdmSearchToken_FindFiles)>
    Public Property FindFiles As Boolean?

    <SearchToken(EdmSearchToken.EdmSearchToken_FindFolders)>
    Public Property FindFolders As Boolean?

    <SearchToken(EdmSearchToken.EdmSearchToken_FindItems)>
    Public Property FindItems As Boolean?

    ''' <summary>
    ''' Has no SearchToken attribute, so CreateTokens never turns it into a token.
    ''' </summary>
    Public Property Folder As String = String.Empty

    <SearchToken(EdmSearchToken.EdmSearchToken_FolderId)>
    Public Property FolderId As Integer?

    <SearchToken(EdmSearchToken.EdmSearchToken_HistoryStringAfter)>
    Public Property HistoryAfter As Date?

    <SearchToken(EdmSearchToken.EdmSearchToken_HistoryStringBefore)>
    Public Property HistoryBefore As Date?

    <SearchToken(EdmSearchToken.EdmSearchToken_HistoryString)>
    Public Property HistoryString As String

    <SearchToken(EdmSearchToken.EdmSearchToken_HistoryString_Config)>
    Public Property HistoryStringConfiguration As Boolean?

    <SearchToken(EdmSearchToken.EdmSearchToken_HistoryString_FileName)>
    Public Property HistoryStringFileName As Boolean?

    <SearchToken(EdmSearchToken.EdmSearchToken_HistoryString_Labels)>
    Public Property HistoryStringLabels As Boolean?

    <SearchToken(EdmSearchToken.EdmSearchToken_HistoryString_Revision)>
    Public Property HistoryStringRevisionComment As Boolean?

    <SearchToken(EdmSearchToken.EdmSearchToken_HistoryString_State)>
    Public Property HistoryStringStateComment As Boolean?

    <SearchToken(EdmSearchToken.EdmSearchToken_HistoryString_VariableVal)>
    Public Property HistoryStringVariableValues As Boolean?

    <SearchToken(EdmSearchToken.EdmSearchToken_HistoryString_Version)>
    Public Property HistoryStringVersionComment As Boolean?

    <SearchToken(EdmSearchToken.EdmSearchToken_LabelName)>
    Public Property Label As String

    <SearchToken(EdmSearchToken.EdmSearchToken_LabelAfter)>
    Public Property LabelAfter As Date? = Nothing

    <SearchToken(EdmSearchToken.EdmSearchToken_LabelBefore)>
    Public Property LabelBefore As Date? = Nothing

    <SearchToken(EdmSearchToken.EdmSearchToken_LabelByUser)>
    Public Property LabelByUser As String

    <SearchToken(EdmSearchToken.EdmSearchToken_LabelComment)>
    Public Property LabelComment As Boolean?

    <SearchToken(EdmSearchToken.EdmSearchToken_Locked)>
    Public Property Locked As Boolean?

    <SearchToken(EdmSearchToken.EdmSearchToken_LockedBy)>
    Public Property LockedBy As String

    <SearchToken(EdmSearchToken.EdmSearchToken_FileName)>
    Public Property Name As String

    <SearchToken(EdmSearchToken.EdmSearchToken_Recursive)>
    Public Property Recursive As Boolean?

    <SearchToken(EdmSearchToken.EdmSearchToken_StateAfter)>
    Public Property StateAfter As Date?

    <SearchToken(EdmSearchToken.EdmSearchToken_StateBefore)>
    Public Property StateBefore As Date?

    <SearchToken(EdmSearchToken.EdmSearchToken_StateByUser)>
    Public Property StateByUser As String

    <SearchToken(EdmSearchToken.EdmSearchToken_StateHistoric)>
    Public Property StateHistoric As Boolean?

    <SearchToken(EdmSearchToken.EdmSearchToken_StateId)>
    Public Property StateId As Integer?

    <SearchToken(EdmSearchToken.EdmSearchToken_StateName)>
    Public Property StateName As String

    <SearchToken(EdmSearchToken.EdmSearchToken_Unlocked)>
    Public Property Unlocked As Boolean?

    <SearchToken(EdmSearchToken.EdmSearchToken_VersionComment)>
    Public Property VersionComment As String

    <SearchToken(EdmSearchToken.EdmSearchToken_VersionAfter)>
    Public Property VersionAfter As Date?

    <SearchToken(EdmSearchToken.EdmSearchToken_VersionBefore)>
    Public Property VersionBefore As Date?

    <SearchToken(EdmSearchToken.EdmSearchToken_VersionsByUser)>
    Public Property VersionsByUser As String

    <SearchToken(EdmSearchToken.EdmSearchToken_WorkflowName)>
    Public Property WorkflowName As String

    ''' <summary>
    ''' Root of the variable-condition tree, read only by CreateVariableOperators. Leaving it
    ''' Nothing adds no variable conditions.
    ''' </summary>
    Public Property Variables As PdmSearchBooleanOperator

#Region "Implementation"
    ''' <summary>
    ''' Reflects over the public properties of the runtime type and uses the first SearchToken
    ''' attribute found on each one. An unset Boolean?, Date? or Integer? boxes to Nothing and is
    ''' skipped, and so is an unset String. A set nullable boxes to its underlying value, so
    ''' SetToken receives a plain Boolean, Date or Integer. An empty string is not Nothing, so it is
    ''' still sent.
    ''' </summary>
    Private Sub CreateTokens(ByVal s As IEdmSearch8)
        For Each p As Reflection.PropertyInfo In Me.GetType.GetProperties
            For Each a As Object In p.GetCustomAttributes(True)
                If TypeOf a Is SearchTokenAttribute Then
                    Dim searchToken As EdmSearchToken = CType(a, SearchTokenAttribute).Token
                    Dim value As Object = p.GetValue(Me)
                    ' Exit For leaves only the attribute loop, so a null property is skipped and
                    ' the next property is still processed.
                    If value Is Nothing Then Exit For
                    s.SetToken(searchToken, value)
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Each call builds a new search from the current property values, so changing properties
    ''' between calls changes the query. The result is fully materialized before it is returned.
    ''' </summary>
    Public Function Execute() As IEnumerable(Of SearchResult)
        Dim search As IEdmSearch8 = _vault.Vault15.CreateSearch
        CreateTokens(search)
        CreateVariableOperators(search)

        Dim items As New List(Of SearchResult)
        Dim edmSearchResult As IEdmSearchResult5 = search.GetFirstResult


        ' Counts every raw hit, including dropped duplicates, so indexes are 1-based positions in
        ' the raw stream and can have gaps. For hits A, A, B the list holds A with index 1 and B
        ' with index 3.
        Dim index As Integer = 0
        Do Until edmSearchResult Is Nothing
            index += 1
            Dim item = New SearchResult(edmSearchResult, index)

            If item.IsFile Then
                ' A file is kept only if no earlier kept file has the same Id, Version and
                ' ParentFolderId, so the first occurrence wins. The check scans the whole list for
                ' each hit. Non-file results skip this check and are always added.
                If items.Where(Function(r) r.IsFile And r.Id = item.Id And r.Version = item.Version And r.ParentFolderId = item.ParentFolderId).FirstOrDefault Is Nothing Then
                    items.Add(item)
                End If
            Else
                items.Add(item)
            End If

            ' The loop ends when GetNextResult returns Nothing.
            edmSearchResult = search.GetNextResult
        Loop
        Return items
    End Function

    Private Sub CreateVariableOperators(ByVal s As IEdmSearch8)
        If Variables Is Nothing Then Return
        CreateOperator(s, Variables)
    End Sub

    ''' <summary>
    ''' Walks the operator tree depth-first. It opens the group, adds this node's variables,
    ''' recurses into the children, then closes the same group. For And{v1, Or{v2, v3}} the calls
    ''' are BeginAND, v1, BeginOR, v2, v3, EndOR, EndAND. A node whose Type is neither And nor Or
    ''' opens no group, and its variables and children go into the enclosing group.
    ''' </summary>
    Private Sub CreateOperator(ByVal s As IEdmSearch8, varOp As PdmSearchBooleanOperator)
        If varOp.Type = PdmSearchBooleanOperatorType.And Then
            s.BeginAND()
        ElseIf varOp.Type = PdmSearchBooleanOperatorType.Or Then
            s.BeginOR()
        End If

        For Each var In varOp.Variables
            s.AddVariable2(var.Name, var.Value, var.ComparisonType)
        Next

        For Each childOp In varOp.ChildOperators
            CreateOperator(s, childOp)
        Next

        ' Repeats the opening test so each End call matches the Begin made for this node.
        If varOp.Type = PdmSearchBooleanOperatorType.And Then
            s.EndAND()
        ElseIf varOp.Type = PdmSearchBooleanOperatorType.Or Then
            s.EndOR()
        End If
    End Sub
#End Region

End Class
