' Holds a project key, a project version and five string lists as state for derived classes. A
' derived class must supply Execute, which returns an XDocument, and CreateNewRelease. The
' protected Create helpers build the ReleaseNotes root, Version, Issue, AffectsVersion and
' FixVersion elements, all in the one rel namespace, so pieces from different helpers share the
' same qualified names. The connection and login members do nothing here, so a derived class that
' needs a session overrides them.
Imports System
Imports System.Collections.Generic
Imports System.Xml.Linq
Imports System.Xml.XPath
Public MustInherit Class ReleaseNotesQueryBase

    ' Fields
    Private _projectKey As String
    ''' <summary>
    ''' Like _projectKey above, this stays Nothing until set through its property; nothing in this
    ''' class checks either value.
    ''' </summary>
    Private _projectVersion As String
    ''' <summary>
    ''' These five lists are created once in the constructor and never replaced, so the properties
    ''' below always return the same list, never Nothing.
    ''' </summary>
    Private _issueTypes As List(Of String)
    Private _issueResolutions As List(Of String)
    Private _issueStatuses As List(Of String)
    Private _fixVersions As List(Of String)
    Private _affectsVersions As List(Of String)

    Public MustOverride Function Execute() As XDocument
    Public MustOverride Sub CreateNewRelease(ByVal sourceVersionName As String, ByVal newVersionName As String, ByVal releaseStatus As String, ByVal releaseResolution As String)

    ' Methods
    Public Sub New()
        Me._issueTypes = New List(Of String)
        Me._issueResolutions = New List(Of String)
        Me._issueStatuses = New List(Of String)
        Me._fixVersions = New List(Of String)
        Me._affectsVersions = New List(Of String)
    End Sub

    ''' <summary>
    ''' Empty here, as is CloseConnection; a derived class that holds a connection overrides both.
    ''' </summary>
    Public Overridable Sub OpenConnection()
    End Sub

    Public Overridable Sub CloseConnection()
    End Sub

    ''' <summary>
    ''' With an empty body the function returns the default Boolean, False, so a login that is not
    ''' overridden reports failure.
    ''' </summary>
    Public Overridable Function Login(ByVal serviceUrl As String, ByVal userName As String, ByVal passWord As String) As Boolean
    End Function

    ''' <summary>
    ''' Same as the three-argument form but without a service URL; it also returns False unless
    ''' overridden.
    ''' </summary>
    Public Overridable Function Login(ByVal userName As String, ByVal passWord As String) As Boolean
    End Function

    ''' <summary>
    ''' Likewise returns False unless a derived class overrides it.
    ''' </summary>
    Public Overridable Function Logout() As Boolean
    End Function


    Protected Function CreateRootElement() As XElement
        ' Versions and Issues start empty; nothing in this class fills them.
        Dim e As XElement = <rel:ReleaseNotes xmlns:rel="http://www.solbelia.com/Schemas/ReleaseNotes.1.1.0.xsd">
                                <rel:Versions/>
                                <rel:Issues/>
                            </rel:ReleaseNotes>

        Return e
    End Function


    Protected Function CreateVersionElement(ByVal versionId As String, ByVal description As String, ByVal dateReleased As DateTime?, ByVal archived As Boolean) As XElement
        ' Boolean.ToString ignores the culture it is given, so IsArchived always reads "True" or
        ' "False" whatever culture is passed.
        Dim e As XElement = <rel:Version Id=<%= versionId %> Description=<%= description %> IsArchived=<%= archived.ToString(System.Globalization.CultureInfo.GetCultureInfo("en-us")) %> xmlns:rel="http://www.solbelia.com/Schemas/ReleaseNotes.1.1.0.xsd"/>

        If dateReleased.HasValue Then
            ' Like IsArchived, this text does not follow the current thread culture; the date is
            ' written as en-us writes it. With no value, the DateReleased attribute is not added.
            e.@DateReleased = dateReleased.Value.ToString(System.Globalization.CultureInfo.GetCultureInfo("en-us"))
        End If

        Return e
    End Function

    Protected Function CreateIssueElement(ByVal id As String, ByVal issueType As String, ByVal status As String, ByVal resolution As String, ByVal summary As String, ByVal description As String, ByVal comment As String) As XElement
        ' The four codes become attributes and the three texts become child elements in the order
        ' Summary, Description, Comment; a Nothing text leaves its child element empty.
        Dim e As XElement = <rel:Issue Id=<%= id %> Type=<%= issueType %> Status=<%= status %> Resolution=<%= resolution %> xmlns:rel="http://www.solbelia.com/Schemas/ReleaseNotes.1.1.0.xsd">
                                <rel:Summary><%= summary %></rel:Summary>
                                <rel:Description><%= description %></rel:Description>
                                <rel:Comment><%= comment %></rel:Comment>
                            </rel:Issue>
        Return e
    End Function

    Protected Function CreateAffectsVersionElement(ByVal versionRef As String) As XElement
        ' The reference is written as given; nothing here checks that a Version with that Id
        ' exists.
        Return <rel:AffectsVersion VersionRef=<%= versionRef %> xmlns:rel="http://www.solbelia.com/Schemas/ReleaseNotes.1.1.0.xsd"/>
    End Function

    Protected Function CreateFixVersionElement(ByVal versionRef As String) As XElement
        ' Same shape as AffectsVersion, only under the FixVersion name.
        Return <rel:FixVersion VersionRef=<%= versionRef %> xmlns:rel="http://www.solbelia.com/Schemas/ReleaseNotes.1.1.0.xsd"/>
    End Function

    ' Properties
    Public Property ProjectKey() As String
        Get
            Return Me._projectKey
        End Get
        Set(ByVal value As String)
            Me._projectKey = value
        End Set
    End Property

    Public Property ProjectVersion() As String
        Get
            Return Me._projectVersion
        End Get
        Set(ByVal value As String)
            Me._projectVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only applies only to the reference: callers add and remove items in the returned list,
    ''' and this object sees those changes.
    ''' </summary>
    Public ReadOnly Property IssueTypes() As List(Of String)
        Get
            Return Me._issueTypes
        End Get
    End Property

    Public ReadOnly Property IssueResolutions() As List(Of String)
        Get
            Return Me._issueResolutions
        End Get
    End Property

    Public ReadOnly Property IssueStatuses() As List(Of String)
        Get
            Return Me._issueStatuses
        End Get
    End Property

    Public ReadOnly Property FixVersions() As List(Of String)
        Get
            Return Me._fixVersions
        End Get
    End Property

    Public ReadOnly Property AffectsVersions() As List(Of String)
        Get
            Return Me._affectsVersions
        End Get
    End Property

End Class
