Imports System.Data.Common
Imports System.Threading
Imports SolbeLia.ObveVik
Imports SolbeLia.ProfileEditor
Imports Xunit

Partial Public Class EditorJobsTests

    Private Shared Sub RunConnectionTest(editor As DatabaseConnectionEditorPresenter)
        editor.TestConnectionCommand.Execute(Nothing)
        SpinWait.SpinUntil(Function() editor.ConnectionTestStatus = ConnectionTestStatus.TestCompleted, 20000)
    End Sub

    <OdbcFact>
    Public Sub TestDatabaseConnectionReportsSuccessOrError()
        DispatcherContext.Patch()
        Dim mode = OpenInEditor(CopyOfProfile("Sample.cwpx"))
        Dim connection = mode.Profile.Root.AllSections.OfType(Of DatabaseListsSection)().Single().AddChild(Of DatabaseConnectionSection)()
        connection.ConnectionType = GetType(Odbc.OdbcConnection)
        connection.ConnectionString = OdbcServer.ConnectionString
        Dim editor = CType(mode.Presenter.Root.FindPresenter(connection).CreateEditor(Nothing, False), DatabaseConnectionEditorPresenter)

        RunConnectionTest(editor)
        Assert.True(editor.ConnectionIsValid, editor.ConnectionError)

        Dim unreachable As New DbConnectionStringBuilder With {.ConnectionString = OdbcServer.ConnectionString}
        unreachable("Port") = "1"
        connection.ConnectionString = unreachable.ConnectionString
        RunConnectionTest(editor)
        Assert.False(editor.ConnectionIsValid)
        Assert.NotEmpty(editor.ConnectionError)
    End Sub

End Class
