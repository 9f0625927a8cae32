' Runs searches against the vault and wraps their results for callers. Search gathers filter
' settings as plain properties; its Execute copies them into a Search2 object, adding folder,
' state and variable filters only when they are set, and returns SearchResult objects.
' SearchResult holds one underlying result and a row number and reads each property from that
' result when it is accessed. Name is the only property marked with SearchResultPropertyAttribute,
' which is how ResultPropertyNames finds it by reflection. SearchTokenAttribute stores a single
' search token on whatever it decorates.
Imports System.Reflection
Imports SolbeLia.ObveVik.Activities.Api

''' <summary>
''' A marker with no members; only its presence on a property matters, and ResultPropertyNames
''' checks for it.
''' </summary>
Public Class SearchResultPropertyAttribute
    Inherits Attribute
End Class
Public Class SearchResult
    Implements IEpdmSearchResult
    ''' <summary>
    ''' The underlying vault result; each property reads it at access time rather than caching a
    ''' copy.
    ''' </summary>
    Private _result As EPDM.Interop.epdm.IEdmSearchResult5
    ''' <summary>
    ''' Set by whoever creates the result; exposed through Row, which is not part of
    ''' IEpdmSearchResult.
    ''' </summary>
    Private _rowNumber As Integer
    Friend Sub New(ByVal result As EPDM.Interop.epdm.IEdmSearchResult5, ByVal rowNumber As Integer)
        _result = result
        _rowNumber = rowNumber
    End Sub
    ''' <summary>
    ''' Builds a new list on every call by reflecting over public properties. Today it yields
    ''' ["Name"], and tagging another property adds that property's name.
    ''' </summary>
    Public Shared ReadOnly Property ResultPropertyNames As List(Of String)
        Get
            Dim t = GetType(SearchResult)
            Dim list As New List(Of String)
            Dim properties = t.GetProperties
            For Each p In properties
                ' Returns Nothing for properties that lack the marker, and those are skipped.
                Dim attribute = p.GetCustomAttribute(Of SearchResultPropertyAttribute)
                If attribute IsNot Nothing Then
                    list.Add(p.Name)
                End If
            Next
            Return list
        End Get
    End Property
    Public ReadOnly Property Version As Integer Implements ObveVik.Activities.Api.IEpdmSearchResult.Version
        Get
            Return _result.Version
        End Get
    End Property
    Public ReadOnly Property Id As Integer Implements ObveVik.Activities.Api.IEpdmSearchResult.Id
        Get
            Return _result.ID
        End Get
    End Property
    Public ReadOnly Property ParentFolderId As Integer Implements ObveVik.Activities.Api.IEpdmSearchResult.ParentFolderId
        Get
            Return _result.ParentFolderID
        End Get
    End Property
    Public ReadOnly Property Row As Integer
        Get
            Return _rowNumber
        End Get
    End Property
    <SearchResultProperty()>
    Public ReadOnly Property Name As String
        Get
            Return _result.Name
        End Get
    End Property
    Public ReadOnly Property Path As String Implements ObveVik.Activities.Api.IEpdmSearchResult.Path
        Get
            Return _result.Path
        End Get
    End Property
    Public ReadOnly Property IsFile As Boolean Implements ObveVik.Activities.Api.IEpdmSearchResult.IsFile
        Get
            ' IsFile and IsFolder each ask the result separately what kind of object it is.
            Return _result.IsKindOf(EPDM.Interop.epdm.EdmObjectType.EdmObject_File)
        End Get
    End Property
    Public ReadOnly Property IsFolder As Boolean Implements ObveVik.Activities.Api.IEpdmSearchResult.IsFolder
        Get
            Return _result.IsKindOf(EPDM.Interop.epdm.EdmObjectType.EdmObject_Folder)
        End Get
    End Property
    Public ReadOnly Property StateName As String Implements ObveVik.Activities.Api.IEpdmSearchResult.StateName
        Get
            Return _result.StateName
        End Get
    End Property
    Public ReadOnly Property LockedByUserName As String Implements ObveVik.Activities.Api.IEpdmSearchResult.LockedByUserName
        Get
            Return _result.LockedByUserName
        End Get
    End Property
    Public ReadOnly Property LockedOnComputer As String Implements ObveVik.Activities.Api.IEpdmSearchResult.LockedOnComputer
        Get
            Return _result.LockedOnComputer
        End Get
    End Property
    Public ReadOnly Property LockPath As String Implements ObveVik.Activities.Api.IEpdmSearchResult.LockPath
        Get
            Return _result.LockPath
        End Get
    End Property
    Public ReadOnly Property FileSize As Integer Implements ObveVik.Activities.Api.IEpdmSearchResult.FileSize
        Get
            Return _result.FileSize
        End Get
    End Property
    ''' <summary>
    ''' The date is passed through as Object, with no conversion.
    ''' </summary>
    Public ReadOnly Property FileDate As Object Implements ObveVik.Activities.Api.IEpdmSearchResult.FileDate
        Get
            Return _result.FileDate
        End Get
    End Property
End Class
<CLSCompliant(False)>
Public Class Search
    Private _vault As Vault
    Private _IncludeFiles As Boolean
    Private _IncludeFolders As Boolean
    Private _Recursive As Boolean
    Private _SearchPattern As String
    Private _HistoricStates As Boolean
    Private _UnlockedFiles As Boolean
    Private _LockedFiles As Boolean
    ''' <summary>
    ''' A value of 0 means no start folder is applied when searching.
    ''' </summary>
    Private _StartFolderId As Integer
    ''' <summary>
    ''' A value of 0 means no state filter is applied.
    ''' </summary>
    Private _StateId As Integer
    Private _VersionComment As String

    ''' <summary>
    ''' Starts as an empty dictionary, but the setter accepts Nothing, so Execute checks for both
    ''' cases.
    ''' </summary>
    Private _Variables As New Dictionary(Of Object, Object)
    Public Sub New(vault As Vault)
        _vault = vault
    End Sub
    Public Property IncludeFiles() As Boolean
        Get
            Return _IncludeFiles
        End Get
        Set(ByVal Value As Boolean)
            _IncludeFiles = Value
        End Set
    End Property
    Public Property IncludeFolders() As Boolean
        Get
            Return _IncludeFolders
        End Get
        Set(ByVal Value As Boolean)
            _IncludeFolders = Value
        End Set
    End Property
    Public Property Recursive() As Boolean
        Get
            Return _Recursive
        End Get
        Set(ByVal Value As Boolean)
            _Recursive = Value
        End Set
    End Property
    Public Property SearchPattern() As String
        Get
            Return _SearchPattern
        End Get
        Set(ByVal Value As String)
            _SearchPattern = Value
        End Set
    End Property
    Public Property HistoricStates() As Boolean
        Get
            Return _HistoricStates
        End Get
        Set(ByVal Value As Boolean)
            _HistoricStates = Value
        End Set
    End Property
    Public Property UnlockedFiles() As Boolean
        Get
            Return _UnlockedFiles
        End Get
        Set(ByVal Value As Boolean)
            _UnlockedFiles = Value
        End Set
    End Property
    Public Property LockedFiles() As Boolean
        Get
            Return _LockedFiles
        End Get
        Set(ByVal Value As Boolean)
            _LockedFiles = Value
        End Set
    End Property
    Public Property StartFolderId() As Integer
        Get
            Return _StartFolderId
        End Get
        Set(ByVal Value As Integer)
            _StartFolderId = Value
        End Set
    End Property
    Public Property StateId() As Integer
        Get
            Return _StateId
        End Get
        Set(ByVal Value As Integer)
            _StateId = Value
        End Set
    End Property
    Public Property VersionComment() As String
        Get
            Return _VersionComment
        End Get
        Set(ByVal Value As String)
            _VersionComment = Value
        End Set
    End Property
    Public Property Variables() As Dictionary(Of Object, Object)
        Get
            Return _Variables
        End Get
        Set(ByVal Value As Dictionary(Of Object, Object))
            _Variables = Value
        End Set
    End Property

    ''' <summary>
    ''' Runs the search in the vault. A start folder or state of 0 does not limit it; each variable
    ''' must equal its value.
    ''' </summary>
    Public Function Execute() As IEnumerable(Of SearchResult)
        ' Copies the plain settings straight into the vault search, so an unset property passes
        ' its default value (False or Nothing).
        Dim search As New Search2(_vault) With {.FindFiles = IncludeFiles, .FindFolders = IncludeFolders, .Recursive = Recursive,
            .Name = SearchPattern, .StateHistoric = HistoricStates, .Locked = LockedFiles, .Unlocked = UnlockedFiles, .VersionComment = VersionComment}
        ' Folder and state are set only when they are non-zero, so Search2 keeps its own defaults
        ' otherwise.
        If StartFolderId <> 0 Then search.FolderId = StartFolderId
        If StateId <> 0 Then search.StateId = StateId
        If Variables IsNot Nothing AndAlso Variables.Count > 0 Then
            ' Each pair becomes an equality condition with the key converted by CStr; for example,
            ' {"Number": "A-100"} adds one condition Number = "A-100".
            search.Variables = New PdmSearchBooleanOperator()
            For Each pair In Variables
                search.Variables.Variables.Add(New PdmSearchBooleanOperatorVariable With {.Name = CStr(pair.Key), .Value = pair.Value, .ComparisonType = EPDM.Interop.epdm.EdmVarOp.EdmVarOp_Equal})
            Next
        End If
        ' The results come straight from Search2.Execute.
        Return search.Execute()
    End Function
End Class
''' <summary>
''' Holds one search token value for the member or type it is applied to.
''' </summary>
<CLSCompliant(False)>
Public Class SearchTokenAttribute
    Inherits Attribute
    Private _Token As EPDM.Interop.epdm.EdmSearchToken
    Public Property Token() As EPDM.Interop.epdm.EdmSearchToken
        Get
            Return _Token
        End Get
        Set(ByVal Value As EPDM.Interop.epdm.EdmSearchToken)
            _Token = Value
        End Set
    End Property
    ''' <summary>
    ''' Stores the token through the property, so the getter returns the value passed here.
    ''' </summary>
    Public Sub New(ByVal t As EPDM.Interop.epdm.EdmSearchToken)
        Me.Token = t
    End Sub
End Class
