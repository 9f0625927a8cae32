Imports System.Data.SQLite
Imports System.IO
Imports System.Net
Imports SolbeLia.ObveVik
Imports Xunit

Public Class ListCacheTests
    Implements IDisposable

    Private Const MaterialsId As String = "11000000-0000-0000-0000-000000001002"
    Private Const SuppliersId As String = "11000000-0000-0000-0000-000000001004"

    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "obvevik-lists-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _listener As New HttpListener()
    Private ReadOnly _baseAddress As String

    Public Sub New()
        Directory.CreateDirectory(_folder)
        For Each file In Directory.GetFiles(ProfileTests.DataFile("Lists"))
            IO.File.Copy(file, Path.Combine(_folder, Path.GetFileName(file)))
        Next
        Execute(Path.Combine(_folder, "purchasing.db"), "create table Suppliers (Name varchar, City varchar); insert into Suppliers values ('Metalli Oy', 'Turku'), ('Alu AB', 'Malmo')")
        _baseAddress = $"http://127.0.0.1:{FreePort()}/"
        _listener.Prefixes.Add(_baseAddress)
        _listener.Start()
        _listener.BeginGetContext(AddressOf Answer, Nothing)
    End Sub

    Private Shared Function FreePort() As Integer
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Return port
    End Function

    Private Sub Answer(result As IAsyncResult)
        Dim context As HttpListenerContext
        Try
            context = _listener.EndGetContext(result)
            _listener.BeginGetContext(AddressOf Answer, Nothing)
        Catch ex As Exception When TypeOf ex Is HttpListenerException OrElse TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is InvalidOperationException
            Return
        End Try
        Dim body = Text.Encoding.UTF8.GetBytes(If(context.Request.Url.AbsolutePath = "/finishes",
            "[{""Code"":""F1"",""Finish"":""Zinc plated""},{""Code"":""F2"",""Finish"":null}]", "[]"))
        context.Response.ContentType = "application/json"
        context.Response.OutputStream.Write(body, 0, body.Length)
        context.Response.Close()
    End Sub

    Private Shared Sub Execute(database As String, sql As String)
        Using connection As New SQLiteConnection("Data Source=" & database)
            connection.Open()
            Using command = connection.CreateCommand()
                command.CommandText = sql
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Function ProfileFile() As String
        Dim file = Path.Combine(_folder, "Lists.cwpx")
        IO.File.WriteAllText(file, IO.File.ReadAllText(file).Replace("http://127.0.0.1:1/", _baseAddress))
        Return file
    End Function

    Private Function ReadCache(tableId As String, ParamArray columns() As String) As List(Of String)
        Dim rows As New List(Of String)
        Using connection As New SQLiteConnection("Data Source=" & Path.Combine(_folder, "Lists.db"))
            connection.Open()
            Using command = connection.CreateCommand()
                command.CommandText = $"select {String.Join(", ", columns.Select(Function(c) """" & c & """"))} from ""{tableId}"" order by id"
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        rows.Add(String.Join("|", Enumerable.Range(0, reader.FieldCount).Select(Function(i) Convert.ToString(reader.GetValue(i)))))
                    End While
                End Using
            End Using
        End Using
        Return rows
    End Function

    ''' <summary>
    ''' Runs the command line's standalone sequencer: -Profile file -SynchronizeLists -SynchronizationModes modes.
    ''' </summary>
    Private Shared Function Synchronize(profileFile As String, modes As String) As ProfileJobsHost
        Dim app = ProfileTests.CreateApplication()
        app.InitializeServices()
        Dim host = CType(app.Host, ProfileJobsHost)
        Dim sequencer As New StandaloneApplicationSequencer(app)
        sequencer.Subscribe(host)
        sequencer.Initialize(New Dictionary(Of String, Object) From {{"Profile", profileFile}, {"SynchronizeLists", ""}, {"SynchronizationModes", modes}})
        sequencer.Start()
        Return host
    End Function

    <Fact>
    Public Sub SynchronizeLists_FromTheCommandLine_FillsTheCacheFromTextXmlDatabaseAndWeb()
        Dim host = Synchronize(ProfileFile(), "Automatic")

        Assert.Empty(host.Errors)
        Dim lists = host.Application.Profile.Root.Lists
        Dim materials = lists.FileLists.FindChildren(Of TextFileSection)().Single()
        Assert.Equal({"Code", "Material", "Density"}, materials.Columns.Select(Function(c) c.Name))
        Assert.Equal({"S235|Steel S235|7850", "AW6082|Aluminium; 6082|2700"}, ReadCache(materials.Id, materials.Columns.Select(Function(c) c.Id).ToArray()))

        Dim surfaces = lists.FileLists.FindChildren(Of XmlFileSection)().Single()
        Assert.Equal({"N7|1.6", "N9|6.3"}, ReadCache(surfaces.Id, surfaces.Columns.Select(Function(c) c.Id).ToArray()))

        Dim suppliers = lists.DatabaseLists.FindChildren(Of QueryListSection)().Single()
        Assert.Equal({"Alu AB|Malmo", "Metalli Oy|Turku"}, ReadCache(suppliers.Id, suppliers.Columns.Select(Function(c) c.Id).ToArray()))

        Dim finishes = lists.HttpLists.FindChildren(Of JsonHttpListSection)().Single()
        Assert.Equal({"F1|Zinc plated", "F2|"}, ReadCache(finishes.Id, finishes.Columns.Select(Function(c) c.Id).ToArray()))
    End Sub

    <Fact>
    Public Sub SynchronizeLists_TakesASeparatorLineBeforeTheHeaderAsNoRow()
        IO.File.WriteAllText(Path.Combine(_folder, "materials.txt"), "set separator |" & vbCrLf & "Code|Material|Density" & vbCrLf & "S235|Steel S235|7850" & vbCrLf)
        Dim host = Synchronize(ProfileFile(), "Automatic")

        Dim materials = host.Application.Profile.Root.Lists.FileLists.FindChildren(Of TextFileSection)().Single()
        Assert.Equal({"Code", "Material", "Density"}, materials.Columns.Select(Function(c) c.Name))
        Assert.Equal({"S235|Steel S235|7850"}, ReadCache(materials.Id, materials.Columns.Select(Function(c) c.Id).ToArray()))
    End Sub

    <Fact>
    Public Sub SynchronizeLists_SplitsAtATabThatTheSeparatorLineNames()
        IO.File.WriteAllText(Path.Combine(_folder, "materials.txt"), "set separator " & vbTab & vbCrLf & "Code" & vbTab & "Material" & vbTab & "Density" & vbCrLf & "S235" & vbTab & "Steel S235" & vbTab & "7850" & vbCrLf)
        Dim host = Synchronize(ProfileFile(), "Automatic")

        Dim materials = host.Application.Profile.Root.Lists.FileLists.FindChildren(Of TextFileSection)().Single()
        Assert.Equal({"Code", "Material", "Density"}, materials.Columns.Select(Function(c) c.Name))
        Assert.Equal({"S235|Steel S235|7850"}, ReadCache(materials.Id, materials.Columns.Select(Function(c) c.Id).ToArray()))
    End Sub

    <Fact>
    Public Sub SynchronizeLists_SkipsAnUnchangedFileListUnlessManualIsAsked()
        Dim profileFile = Me.ProfileFile()
        Synchronize(profileFile, "Automatic")
        Execute(Path.Combine(_folder, "Lists.db"), $"delete from ""{MaterialsId}""")

        Synchronize(profileFile, "Automatic")
        Assert.Empty(ReadCache(MaterialsId, "id"))

        Synchronize(profileFile, "Automatic;Manual")
        Assert.Equal(2, ReadCache(MaterialsId, "id").Count)
    End Sub

    <Fact>
    Public Sub SynchronizeLists_ReportsAnUnreachableWebListAfterTheOtherLists()
        _listener.Stop()
        Dim host = Synchronize(ProfileFile(), "Automatic")

        Dim failure = Assert.IsType(Of SolbeLia.Interfaces.Application.UserFriendlyException)(host.Errors.Single())
        Assert.StartsWith("Failed to synchronize lists:", failure.Message)
        Assert.Equal(2, ReadCache(SuppliersId, "id").Count)
    End Sub

    <Fact>
    Public Sub SynchronizeLists_LeavesTheMissingValuesOfAnEmbeddedRowEmpty()
        Const GradesId As String = "11000000-0000-0000-0000-000000001021"
        Dim profileFile = Me.ProfileFile()
        IO.File.WriteAllText(profileFile, IO.File.ReadAllText(profileFile).Replace("</cw:Feature>",
            $"<cw:CreateSectionFeature Id=""11000000-0000-0000-0000-000000000021"" SectionTypeName=""RegularListSection"" ParentRef=""RegularLists@Lists@Root"" Index=""0"">
               <cw:List Id=""{GradesId}"" Name=""Grades""><cw:LegacyDataRows>
                 <cw:LegacyDataRow><cw:Data>S235</cw:Data><cw:Data>Structural</cw:Data></cw:LegacyDataRow>
                 <cw:LegacyDataRow><cw:Data>X1</cw:Data></cw:LegacyDataRow>
               </cw:LegacyDataRows></cw:List>
             </cw:CreateSectionFeature>
             <cw:CreateSectionFeature Id=""11000000-0000-0000-0000-000000000022"" SectionTypeName=""DataColumnSection"" ParentRef=""{GradesId}"" Index=""0"">
               <cw:Column Id=""11000000-0000-0000-0000-000000001022"" Name=""Code"" />
             </cw:CreateSectionFeature>
             <cw:CreateSectionFeature Id=""11000000-0000-0000-0000-000000000023"" SectionTypeName=""DataColumnSection"" ParentRef=""{GradesId}"" Index=""1"">
               <cw:Column Id=""11000000-0000-0000-0000-000000001023"" Name=""Use"" />
             </cw:CreateSectionFeature>
            </cw:Feature>"))
        Dim host = Synchronize(profileFile, "Automatic")

        Assert.Empty(host.Errors)
        Assert.Equal({"S235|Structural", "X1|"}, ReadCache(GradesId, "11000000-0000-0000-0000-000000001022", "11000000-0000-0000-0000-000000001023"))
    End Sub

    ''' <summary>
    ''' A list's synchronization whose element has no IsEnabled is switched on (as the list editor does).
    ''' </summary>
    <Fact>
    Public Sub SynchronizeLists_SwitchesOnASynchronizationWrittenWithoutASwitch()
        Dim profileFile = Me.ProfileFile()
        IO.File.WriteAllText(profileFile, IO.File.ReadAllText(profileFile).Replace("TreatFirstRowAsColumnHeaders=""true"" />",
            "TreatFirstRowAsColumnHeaders=""true""><cw:Synchronizations><cw:ManualSynchronization /></cw:Synchronizations></cw:TextFile>"))
        Dim app = ProfileTests.CreateApplication()
        app.ActivateProfile(profileFile, False, False)
        Dim manual = app.Profile.Root.Lists.FileLists.FindChildren(Of TextFileSection)().Single().Synchronizations.Single()

        manual.IsEnabled = True
        Assert.True(manual.IsEnabled)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _listener.Close()
        Try
            Directory.Delete(_folder, True)
        Catch ex As IOException
        End Try
    End Sub

End Class
