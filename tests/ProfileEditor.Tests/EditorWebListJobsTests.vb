Imports System.IO
Imports System.Threading
Imports System.Windows.Threading
Imports SolbeLia.ObveVik
Imports SolbeLia.ProfileEditor
Imports Xunit

Partial Public Class EditorJobsTests

    ''' <summary>
    ''' Runs the dispatcher of this thread, as the editor's window would, until done says so: the editors hand
    ''' their results back through Dispatcher.Invoke.
    ''' </summary>
    Private Shared Sub RunDispatcherUntil(done As Func(Of Boolean))
        Dim limit = DateTime.Now.AddSeconds(20)
        While Not done() AndAlso DateTime.Now < limit
            Dim frame As New DispatcherFrame()
            Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background, New Action(Sub() frame.Continue = False))
            Dispatcher.PushFrame(frame)
            Thread.Sleep(20)
        End While
    End Sub

    Private Shared Function OpenWebList(server As WebServiceStandIn) As ProfileEditorMode
        DispatcherContext.Patch()
        DispatcherInvoke.Patch()
        Dim profileFile = CopyOfProfile("WebList.cwpx")
        File.WriteAllText(profileFile, File.ReadAllText(profileFile).Replace("http://127.0.0.1:1/", server.Address))
        Return OpenInEditor(profileFile)
    End Function

    ''' <summary>
    ''' Selects the connection in the tree and clicks its test.
    ''' </summary>
    Private Shared Function TestHttpConnection(mode As ProfileEditorMode) As HttpConnectionEditorPresenter
        mode.Presenter.GotoSelectedProfileSection(mode.Profile.Root.Lists.HttpLists.FindChildren(Of HttpConnectionSection)().Single())
        Dim editor = CType(mode.Presenter.TopLevelEditor, HttpConnectionEditorPresenter)
        editor.TestConnectionCommand.Execute(Nothing)
        RunDispatcherUntil(Function() editor.ConnectionTestStatus = ConnectionTestStatus.TestCompleted)
        Return editor
    End Function

    ''' <summary>
    ''' Selects the web list in the tree, which opens its editor and reads the list's preview. Under Mono the editor
    ''' shows the rows the cache holds and stops at its refresh: the task that reads the web service hands its error
    ''' back through Dispatcher.Invoke(Action), which Mono's WindowsBase lacks, so the task's method can't be compiled.
    ''' </summary>
    Private Shared Function PreviewJsonList(mode As ProfileEditorMode) As JsonHttpListEditorPresenter
        mode.Presenter.GotoSelectedProfileSection(mode.Profile.Root.Lists.HttpLists.FindChildren(Of JsonHttpListSection)().Single())
        Dim editor = CType(mode.Presenter.TopLevelEditor, JsonHttpListEditorPresenter)
        RunDispatcherUntil(Function() Not editor.IsReadingTable)
        Return editor
    End Function

    <Fact>
    Public Sub TestHttpConnectionAndPreviewJsonList()
        Using server As New WebServiceStandIn("designer", "secret")
            server.Lists("finishes") = "[{""Code"":""F1"",""Finish"":""Zinc plated""},{""Code"":""F2"",""Finish"":null}]"
            Dim mode = OpenWebList(server)

            Dim connectionEditor = TestHttpConnection(mode)
            Assert.True(connectionEditor.ConnectionIsValid, connectionEditor.ConnectionError)

            Dim list = mode.Profile.Root.Lists.HttpLists.FindChildren(Of JsonHttpListSection)().Single()
            list.SynchronizeTable(CancellationToken.None, Nothing)
            Dim listEditor = PreviewJsonList(mode)
            Assert.Equal({"F1|Zinc plated", "F2|"}, listEditor.DataTable.Rows.Cast(Of Data.DataRow)().Select(Function(r) $"{r("Code")}|{r("Finish")}"))
        End Using
    End Sub

    <Fact>
    Public Sub JsonListPreviewKeepsCachedValuesInTheirColumnsAfterTheColumnsChange()
        Using server As New WebServiceStandIn("designer", "secret")
            server.Lists("finishes") = "[{""Code"":""F1"",""Finish"":""Zinc plated""}]"
            Dim mode = OpenWebList(server)
            Dim list = mode.Profile.Root.Lists.HttpLists.FindChildren(Of JsonHttpListSection)().Single()
            list.SynchronizeTable(CancellationToken.None, Nothing)

            ' Code is moved after Finish and a column is added: the cached rows are copied into the new table.
            list.Columns.Single(Function(c) c.Name = "Code").MoveAfter(list.Columns.Single(Function(c) c.Name = "Finish"))
            list.AddChild(Of DataColumnSection)().Name = "Grade"
            Dim listEditor = PreviewJsonList(mode)

            Assert.Equal({"F1|Zinc plated|"}, listEditor.DataTable.Rows.Cast(Of Data.DataRow)().Select(Function(r) $"{r("Code")}|{r("Finish")}|{r("Grade")}"))
        End Using
    End Sub

    <Fact>
    Public Sub HttpConnectionAndJsonListReportARefusedLogin()
        Using server As New WebServiceStandIn("designer", "another password")
            server.Lists("finishes") = "[]"
            Dim mode = OpenWebList(server)

            Dim connectionEditor = TestHttpConnection(mode)
            Assert.False(connectionEditor.ConnectionIsValid)
            Assert.Contains("LoginFailedException", connectionEditor.ConnectionError)

            Dim list = mode.Profile.Root.Lists.HttpLists.FindChildren(Of JsonHttpListSection)().Single()
            Assert.Throws(Of SolbeLia.Interfaces.Security.LoginFailedException)(Sub() list.SynchronizeTable(CancellationToken.None, Nothing))
        End Using
    End Sub

End Class
