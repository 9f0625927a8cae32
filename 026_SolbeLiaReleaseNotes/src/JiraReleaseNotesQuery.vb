Imports System.Xml.Linq
Imports SolbeLia.Library.Xml

''' <summary>
''' Class for executing a Release Note query against a Jira SOAP web service.
''' </summary>
Public Class JiraReleaseNotesQuery
    Inherits ReleaseNotesQueryBase

    ''' <summary>
    ''' This is the id of the custom field read as the issue comment.
    ''' </summary>
    Private Const _commentFieldId As String = "customfield_10020"
    Private _service As JiraSoapServiceService = Nothing
    Private _token As String = Nothing
    Private _project As RemoteProject = Nothing
    Private _allTypes As List(Of RemoteIssueType)
    Private _allResolutions As List(Of RemoteResolution)
    Private _allStatuses As List(Of RemoteStatus)

    ''' <summary>
    ''' Create a new Jira Release Notes query.
    ''' </summary>
    Public Sub New()
        _service = New JiraSoapServiceService()
    End Sub

    ''' <summary>
    ''' Get the current Jira service.
    ''' </summary>
    Public ReadOnly Property Service As JiraSoapServiceService
        Get
            Return _service
        End Get
    End Property

    ''' <summary>
    ''' Get the current Jira token.
    ''' </summary>
    Public ReadOnly Property Token As String
        Get
            Return _token
        End Get
    End Property

    ''' <summary>
    ''' Logs in to the web service.
    ''' </summary>
    ''' <param name="serviceUrl">The url for the service.</param>
    ''' <param name="userName">The login user name.</param>
    ''' <param name="passWord">The login password.</param>
    ''' <returns>True is service was created successfully, otherwise false.</returns>
    Public Overrides Function Login(serviceUrl As String, userName As String, passWord As String) As Boolean
        ' The URL stays set on the service, so the two-argument Login uses whichever URL was
        ' set last.
        _service.Url = serviceUrl
        Return Login(userName, passWord)
    End Function

    ''' <summary>
    ''' Logs in to the already specified URL.
    ''' </summary>
    ''' <param name="userName">The login user name.</param>
    ''' <param name="passWord">The login password.</param>
    ''' <returns>True is service was created successfully, otherwise false.</returns>
    Public Overrides Function Login(userName As String, passWord As String) As Boolean
        Try
            ' If login throws, _token keeps its earlier value, so a previous session's token
            ' stays in use.
            _token = _service.login(userName, passWord)
        Catch ex As Exception
            Trace.WriteLine(ex.Message)
            Trace.WriteLine(ex.StackTrace)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Logout from the web service.
    ''' </summary>
    ''' <returns>True if successful, otherwise false.</returns>
    Public Overrides Function Logout() As Boolean
        ' A call is made only when a token exists. Without one, the result is False and the
        ' service is not contacted.
        If String.IsNullOrEmpty(_token) Then Return False
        Return _service.logout(_token)
    End Function

    ''' <summary>
    ''' Execute the query to get the Release Notes information.
    ''' </summary>
    ''' <returns>An XDocument containing the Release Notes information.</returns>
    Public Overrides Function Execute() As XDocument
        ' setup namespaces
        Dim nsNotes As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/ReleaseNotes.1.1.0.xsd")
        Dim nsNameVersions As XName = nsNotes.GetName("Versions")
        Dim nsNameIssues As XName = nsNotes.GetName("Issues")

        ' make sure we have a service and token
        If _service Is Nothing Or String.IsNullOrEmpty(_token) Then Return Nothing
        ' get our project
        _project = _service.getProjectByKey(_token, ProjectKey)
        _allTypes = Nothing
        Dim version As RemoteVersion = Nothing
        Dim doc As XDocument = New XDocument()
        Dim rootElement As XElement = CreateRootElement()
        Try
            ' process versions
            Dim versions As List(Of RemoteVersion) = _service.getVersions(_token, _project.key).ToList()
            For Each ver As RemoteVersion In versions
                Dim e As XElement = CreateVersionElement(ver.id, ver.name, ver.releaseDate, ver.archived)
                ' The root from CreateRootElement must already hold a Versions element in
                ' nsNotes. Every version goes into the first such element.
                rootElement.Elements(nsNameVersions)(0).Add(e)
            Next
            ' process issues by type
            Dim allIssues As List(Of RemoteIssue) = _service.getIssuesFromJqlSearch(_token, "project=" + ProjectKey, Integer.MaxValue).ToList()
            Dim description As String
            Dim statusName As String
            Dim typeName As String
            Dim resolutionName As String
            Dim comment As String
            For Each issue As RemoteIssue In allIssues
                typeName = GetIssueTypeName(issue)
                statusName = GetIssueStatusName(issue)
                resolutionName = GetIssueResolutionName(issue)
                description = issue.description
                comment = GetIssueComment(issue)

                ' The element is built for every issue, but it is attached to the document
                ' only if the filters below pass.
                Dim e As XElement = CreateIssueElement(issue.key, typeName, statusName, resolutionName, issue.summary, description, comment)
                Dim affectsCorrectVersion As Boolean = False
                Dim fixedInCorrectVersion As Boolean = False
                ' An empty version filter accepts every issue, even one with no affected or
                ' fix versions at all.
                If AffectsVersions.Count = 0 Then affectsCorrectVersion = True
                If FixVersions.Count = 0 Then fixedInCorrectVersion = True
                ' A version element is added for every listed version, whether or not it
                ' matched the filter. Matching uses the version name, but the element records
                ' the id.
                For Each v As RemoteVersion In issue.affectsVersions
                    If AffectsVersions.Contains(v.name) Then affectsCorrectVersion = True
                    e.Add(CreateAffectsVersionElement(v.id))
                Next
                For Each v As RemoteVersion In issue.fixVersions
                    If FixVersions.Contains(v.name) Then fixedInCorrectVersion = True
                    e.Add(CreateFixVersionElement(v.id))
                Next

                ' add issues to respective type elements
                ' does the current issue fit our queried types
                If (IssueTypes.Count = 0 OrElse IssueTypes.Contains(typeName)) Then
                    If (IssueResolutions.Count = 0 OrElse IssueResolutions.Contains(resolutionName)) Then
                        If IssueStatuses.Count = 0 OrElse IssueStatuses.Contains(statusName) Then
                            If affectsCorrectVersion Then
                                If fixedInCorrectVersion Then
                                    ' The root must likewise hold an Issues element in nsNotes
                                    ' to receive the matching issues.
                                    rootElement.Elements(nsNameIssues)(0).Add(e)
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            ' The root is attached only after all versions and issues succeed. A failure part
            ' way through leaves the returned document with no root.
            doc.Add(rootElement)
        Catch ex As Exception
            Trace.WriteLine(ex.Message)
            Trace.WriteLine(ex.StackTrace)
        End Try

        ' remove extra namespaces
        XmlProcessor.RemoveNamespaceDeclarations(doc.Root)

        Return doc
    End Function

    Public Overrides Sub CreateNewRelease(sourceVersionName As String, newVersionName As String, releaseStatus As String, releaseResolution As String)
        Throw New NotSupportedException()
    End Sub

    ''' <summary>
    ''' Get the issue type name from the issue id.
    ''' </summary>
    ''' <param name="i">The remote issue.</param>
    ''' <returns>The issue type name or empty string if not found.</returns>
    Private Function GetIssueTypeName(i As RemoteIssue) As String
        ' get all our types if we need to
        If _allTypes Is Nothing Then
            ' The types are fetched once, on first use, for the project read in Execute. Each
            ' Execute clears them, so every run fetches the list for its own project.
            _allTypes = _service.getIssueTypesForProject(_token, _project.id).ToList()
        End If
        ' find the type
        For Each t As RemoteIssueType In _allTypes
            If t.id = i.type Then Return t.name
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' Get the issue resolution name from the issue id.
    ''' </summary>
    ''' <param name="i">The remote issue.</param>
    ''' <returns>The issue resolution name or empty string if not found.</returns>
    Private Function GetIssueResolutionName(i As RemoteIssue) As String
        ' get all our resolutions if we need to
        If _allResolutions Is Nothing Then
            ' The resolutions are fetched once and kept for the life of this instance.
            _allResolutions = _service.getResolutions(_token).ToList()
        End If
        ' find the resolution
        For Each r As RemoteResolution In _allResolutions
            If r.id = i.resolution Then Return r.name
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' Get the issue status name from the issue id.
    ''' </summary>
    ''' <param name="i">The remote issue.</param>
    ''' <returns>The issue status name or empty string if not found.</returns>
    Private Function GetIssueStatusName(i As RemoteIssue) As String
        ' get all our statuses if we need to
        If _allStatuses Is Nothing Then
            ' The statuses are fetched once and kept for the life of this instance.
            _allStatuses = _service.getStatuses(_token).ToList()
        End If
        ' find the status
        For Each s As RemoteStatus In _allStatuses
            If s.id = i.status Then Return s.name
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' Get the issue comment from the issue's custom field specified by _commentFieldId.
    ''' </summary>
    ''' <param name="i">The remote issue.</param>
    ''' <returns>The issue comment or Nothing if not found.</returns>
    Private Function GetIssueComment(i As RemoteIssue) As String
        ' declare return variable
        Dim result As String = Nothing
        ' make sure our remote issue has a custom field
        If i.customFieldValues IsNot Nothing Then
            For Each cf As RemoteCustomFieldValue In i.customFieldValues
                ' The first matching field that has values wins. A matching field with no
                ' values is skipped and the search goes on.
                If cf.customfieldId = _commentFieldId Then
                    If cf.values IsNot Nothing AndAlso cf.values.Count > 0 Then
                        ' Only the first value of the comment field is used.
                        result = cf.values(0)
                        Exit For
                    End If
                End If
            Next
        End If
        Return result
    End Function

End Class
