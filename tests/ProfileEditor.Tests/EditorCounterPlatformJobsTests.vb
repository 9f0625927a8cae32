Imports System.IO
Imports System.Reflection
Imports SolbeLia.ObveVik
Imports SolbeLia.ProfileEditor
Imports Xunit

Partial Public Class EditorJobsTests

    ''' <summary>
    ''' Selecting the generator in the tree opens its editor, which loads the counter document; a
    ''' changed value is committed and saved to the counter file beside the profile. The test command
    ''' hands its number back through Dispatcher.Invoke(Action), which Mono's WindowsBase lacks, so
    ''' the test takes the next number as that callback does, from the section's generator.
    ''' </summary>
    <Fact>
    Public Sub TestXmlCounterFileNumberGeneratorSavesAndCounts()
        Dim mode = OpenInEditor(CopyOfProfile("Sample.cwpx"))
        Dim generator = mode.Profile.Root.NumberGenerators.AddChild(Of XmlNumberGeneratorSection)()
        generator.Name = "Drawing"
        mode.Presenter.GotoSelectedProfileSection(generator)
        Dim editor = CType(mode.Presenter.TopLevelEditor, XmlNumberGeneratorEditorPresenter)
        Threading.SpinWait.SpinUntil(Function() editor.CounterDocument IsNot Nothing, 20000)

        editor.CurrentValue = 41
        Dim counterFile = Path.Combine(mode.Profile.DirectoryName, "Drawing.cwnumx")
        Threading.SpinWait.SpinUntil(Function() File.Exists(counterFile) AndAlso File.ReadAllText(counterFile).Contains("41"), 20000)
        Assert.Equal(counterFile, editor.FullPath)
        Assert.Contains("CurrentValue=""41""", File.ReadAllText(counterFile))

        Assert.Equal("42", generator.CreateGenerator().GetNextNumber())
        Assert.Contains("CurrentValue=""42""", File.ReadAllText(counterFile))
    End Sub

    <Fact>
    Public Sub XmlCounterFileMadeMeanwhileWinsOverTheNewDocument()
        Dim mode = OpenInEditor(CopyOfProfile("Sample.cwpx"))
        Dim generator = mode.Profile.Root.NumberGenerators.AddChild(Of XmlNumberGeneratorSection)()
        generator.Name = "Order"
        mode.Presenter.GotoSelectedProfileSection(generator)
        Dim editor = CType(mode.Presenter.TopLevelEditor, XmlNumberGeneratorEditorPresenter)
        Threading.SpinWait.SpinUntil(Function() editor.CounterDocument IsNot Nothing, 20000)
        Dim newDocument = editor.CounterDocument
        Dim counterFile = Path.Combine(mode.Profile.DirectoryName, "Order.cwnumx")
        Call <ng:Counter xmlns:ng="http://www.solbelia.com/Schemas/ObveVik/XmlNumberGenerator.1.1.0.xsd" CurrentValue="7" Increment="1"/>.Save(counterFile)

        editor.CurrentValue = 41
        Threading.SpinWait.SpinUntil(Function() editor.CounterDocument IsNot newDocument, 20000)
        Assert.Equal(7, editor.CounterDocument.CurrentValue)
        Assert.Contains("CurrentValue=""7""", File.ReadAllText(counterFile))
    End Sub

    <Fact>
    Public Sub TestEpdmNumberGeneratorTakesTheVaultSerialNumber()
        Dim folder = Path.GetDirectoryName(CopyOfProfile("Sample.cwpx"))
        Dim view = Path.Combine(folder, "view")
        Directory.CreateDirectory(Path.Combine(view, ".epdm"))
        Dim views = Path.Combine(folder, "views.xml")
        Call <Views><View vaultName="TestVault" vaultId="{V-1}" viewId="{W-1}" path=<%= view %>/></Views>.Save(views)
        Call <Vault nextId="100"><User id="2" name="admin" password="secret" autoLogin="true"/><SerialNumber name="Parts" next="42" format="PN-{0:00000}"/><Folder id="1" path=""/></Vault>.Save(Path.Combine(view, ".epdm", "vault.xml"))
        Dim previousViews = Environment.GetEnvironmentVariable("EPDM_VIEWS")
        Environment.SetEnvironmentVariable("EPDM_VIEWS", views)
        Try
            Dim mode = OpenInEditor(Path.Combine(folder, "Sample.cwpx"))
            Dim vault = mode.Profile.Root.Connections.AddChild(Of EpdmVaultSection)()
            vault.VaultName = "TestVault"
            vault.AutoLogin = True
            Dim generator = mode.Profile.Root.NumberGenerators.AddChild(Of EpdmNumberGeneratorSection)()
            generator.Vault = vault
            generator.SerialNumberName = "Parts"
            Dim editor = CType(mode.Presenter.Root.FindPresenter(generator).CreateEditor(Nothing, False), EpdmNumberGeneratorEditorPresenter)

            editor.TestNumberGeneratorCommand.Execute(Nothing)
            Assert.Equal("PN-00042", editor.CounterTestValue)

            generator.SerialNumberName = "Missing"
            editor.TestNumberGeneratorCommand.Execute(Nothing)
            Assert.Equal("PN-00042", editor.CounterTestValue)
        Finally
            Environment.SetEnvironmentVariable("EPDM_VIEWS", previousViews)
        End Try
    End Sub

    ''' <summary>
    ''' The editor's TestConnection reports only through message boxes that its continuations hand to
    ''' Dispatcher.Invoke(Action), which Mono's WindowsBase lacks; the test runs the part it starts,
    ''' the login, CSRF token and logout against the platform stand-in, and reads its outcome.
    ''' </summary>
    <Fact>
    Public Sub TestPlatformConnectionLogsInAndIsRefusedWithAWrongPassword()
        Using server As New PlatformStandIn()
            server.Users("designer") = "s3cret"
            server.SecurityContexts.Add("VPLMCreator.Company.Space")
            Dim mode = OpenInEditor(CopyOfProfile("Sample.cwpx"))
            Dim connection = mode.Profile.Root.Connections.AddChild(Of PlatformConnectionSection)()
            connection.TenantId = "r1"
            connection.Server = server.Address
            connection.Username = "designer"
            connection.Password = "s3cret"
            connection.CompanyName = "Company"
            connection.CollaborativeSpaceName = "Space"
            connection.AccessRole = PlatformAccessRole.Author
            Dim editor = CType(mode.Presenter.Root.FindPresenter(connection).CreateEditor(Nothing, False), PlatformConnectionEditorPresenter)
            Dim testConnection = GetType(PlatformConnectionEditorPresenter).GetMethod("InternalTestConnection", BindingFlags.Instance Or BindingFlags.NonPublic)

            Assert.True(CType(testConnection.Invoke(editor, Nothing), Task).Wait(20000))
            Assert.Equal(0, server.SessionCount)

            connection.Password = "wrong!"
            Dim refused = Assert.Throws(Of AggregateException)(Sub() CType(testConnection.Invoke(editor, Nothing), Task).Wait(20000))
            Assert.IsType(Of SolbeLia.Platform.Connection.LoginFailedException)(refused.InnerException)
        End Using
    End Sub

    ''' <summary>
    ''' A collaborative space the user may not work in: the login succeeds and the CSRF token is
    ''' refused, and the session is still logged out.
    ''' </summary>
    <Fact>
    Public Sub TestPlatformConnectionDeniedSpaceStillLogsOut()
        Using server As New PlatformStandIn()
            server.Users("designer") = "s3cret"
            server.SecurityContexts.Add("VPLMCreator.Company.Space")
            Dim mode = OpenInEditor(CopyOfProfile("Sample.cwpx"))
            Dim connection = mode.Profile.Root.Connections.AddChild(Of PlatformConnectionSection)()
            connection.TenantId = "r1"
            connection.Server = server.Address
            connection.Username = "designer"
            connection.Password = "s3cret"
            connection.CompanyName = "Company"
            connection.CollaborativeSpaceName = "Other Space"
            connection.AccessRole = PlatformAccessRole.Author
            Dim editor = CType(mode.Presenter.Root.FindPresenter(connection).CreateEditor(Nothing, False), PlatformConnectionEditorPresenter)
            Dim testConnection = GetType(PlatformConnectionEditorPresenter).GetMethod("InternalTestConnection", BindingFlags.Instance Or BindingFlags.NonPublic)

            Dim denied = Assert.Throws(Of AggregateException)(Sub() CType(testConnection.Invoke(editor, Nothing), Task).Wait(20000))
            Assert.IsType(Of SolbeLia.Platform.Connection.UnauthorizedAccessException)(denied.InnerException)
            Assert.Equal(0, server.SessionCount)
        End Using
    End Sub

End Class
