Imports System.IO
Imports SolbeLia.Library.Xml
Imports SolbeLia.ReleaseNotes
Imports Xunit

Public Class ReleaseNotesTests

    Private Shared ReadOnly Rel As XNamespace = "http://www.solbelia.com/Schemas/ReleaseNotes.1.1.0.xsd"

    Private Shared Function CreateTracker() As JiraSoapStandIn
        Dim tracker As New JiraSoapStandIn
        tracker.Users.Add("builder", "secret")
        tracker.Projects.Add(New Bean("RemoteProject", "id", "10100", "name", "ObveVik", "key", "OV"))
        Dim v60 As New Bean("RemoteVersion", "id", "20060", "name", "6.0.0", "archived", True, "releaseDate", New Date(2023, 5, 2, 0, 0, 0, DateTimeKind.Utc))
        Dim v61 As New Bean("RemoteVersion", "id", "20061", "name", "6.1.0", "archived", False, "releaseDate", Nothing)
        tracker.Versions.Add("OV", New BeanArray("RemoteVersion", v61, v60))
        tracker.IssueTypes.Add("10100", New BeanArray("RemoteIssueType",
            New Bean("RemoteIssueType", "id", "1", "name", "Bug"),
            New Bean("RemoteIssueType", "id", "4", "name", "Improvement")))
        tracker.Statuses = New BeanArray("RemoteStatus",
            New Bean("RemoteStatus", "id", "1", "name", "Open"),
            New Bean("RemoteStatus", "id", "6", "name", "Closed"))
        tracker.Resolutions = New BeanArray("RemoteResolution", New Bean("RemoteResolution", "id", "1", "name", "Fixed"))
        tracker.Issues.Add("OV", New BeanArray("RemoteIssue",
            Issue("OV-1", "1", "6", "1", "Crash on save", New BeanArray("RemoteVersion", v60), New BeanArray("RemoteVersion", v61),
                  New Bean("RemoteCustomFieldValue", "customfieldId", "customfield_10020", "values", {"Saving no longer crashes."})),
            Issue("OV-2", "4", "1", Nothing, "Faster export", New BeanArray("RemoteVersion"), New BeanArray("RemoteVersion", v61)),
            Issue("OV-3", "1", "6", "1", "Wrong units", New BeanArray("RemoteVersion"), New BeanArray("RemoteVersion", v60))))
        Return tracker
    End Function

    Private Shared Function Issue(key As String, type As String, status As String, resolution As String, summary As String,
                                  affects As BeanArray, fixes As BeanArray, ParamArray customFields() As Bean) As Bean
        Return New Bean("RemoteIssue", "id", key, "affectsVersions", affects,
                        "customFieldValues", New BeanArray("RemoteCustomFieldValue", customFields),
                        "description", summary & ".", "fixVersions", fixes, "key", key, "resolution", resolution,
                        "status", status, "summary", summary, "type", type)
    End Function

    <Fact>
    Public Sub ExecuteReadsTheClosedIssuesOfAVersionFromTheTracker()
        Using tracker As JiraSoapStandIn = CreateTracker()
            Dim query As New JiraReleaseNotesQuery With {.ProjectKey = "OV"}
            query.FixVersions.Add("6.1.0")
            query.IssueStatuses.Add("Closed")

            Assert.True(query.Login(tracker.Url, "builder", "secret"))
            Dim notes As XDocument = query.Execute()
            Assert.True(query.Logout())

            Assert.Equal({"6.1.0", "6.0.0"}, notes.Root.Element(Rel + "Versions").Elements(Rel + "Version").Select(Function(v) v.@Description))
            Dim issue As XElement = notes.Root.Element(Rel + "Issues").Elements(Rel + "Issue").Single()
            Assert.Equal("OV-1", issue.@Id)
            Assert.Equal("Bug", issue.@Type)
            Assert.Equal("Fixed", issue.@Resolution)
            Assert.Equal("Saving no longer crashes.", issue.Element(Rel + "Comment").Value)
            Assert.Equal({"20060"}, issue.Elements(Rel + "AffectsVersion").Select(Function(v) v.@VersionRef))

            ' The update checker loads published notes as a ReleaseNotesDocument; the query's notes are of the current version.
            Dim file As String = Path.GetTempFileName()
            Try
                notes.Save(file)
                Assert.Equal(ConversionLevel.None, New ReleaseNotesDocument().Load(file).ConversionLevel)
            Finally
                IO.File.Delete(file)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub TheUpdateCheckerShowsTheClosedIssuesOfTheNewestVersionFromTheQuerysNotes()
        Dim notes As XDocument
        Using tracker As JiraSoapStandIn = CreateTracker()
            Dim query As New JiraReleaseNotesQuery With {.ProjectKey = "OV"}
            query.IssueStatuses.Add("Closed")
            Assert.True(query.Login(tracker.Url, "builder", "secret"))
            notes = query.Execute()
        End Using

        ' The notes are published on a web server of the test's own.
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim url As String = String.Format("http://127.0.0.1:{0}/", CType(probe.LocalEndpoint, Net.IPEndPoint).Port)
        probe.Stop()
        Using server As New Net.HttpListener
            server.Prefixes.Add(url)
            server.Start()
            Dim publish = Threading.Tasks.Task.Run(Sub()
                                                       Dim context = server.GetContext()
                                                       notes.Save(context.Response.OutputStream)
                                                       context.Response.Close()
                                                   End Sub)
            ' Created on a thread with a dispatcher, as a program's UI thread has (Mono's DependencyObject makes none).
            Dim dispatcher = Windows.Threading.Dispatcher.CurrentDispatcher
            Dim checker As New UpdateChecker(New Uri(url & "ReleaseNotes.xml"), New Version(6, 0, 0))
            Assert.True(checker.Refresh())
            publish.Wait()
            Assert.Equal(New Version(6, 1, 0), checker.LatestVersion)
            Assert.Equal({"OV-1"}, checker.ClosedIssues.Select(Function(i) i.Id))
            Assert.Equal("Crash on save", checker.ClosedIssues.Single().Summary)
        End Using
    End Sub

    <Fact>
    Public Sub AFailedLoginLeavesTheQueryWithoutNotes()
        Using tracker As JiraSoapStandIn = CreateTracker()
            Dim query As New JiraReleaseNotesQuery With {.ProjectKey = "OV"}

            Assert.False(query.Login(tracker.Url, "builder", "wrong"))
            Assert.Null(query.Execute())
            Assert.False(query.Logout())
        End Using
    End Sub

End Class
