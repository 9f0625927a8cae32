Imports System.IO
Imports System.Windows.Input
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.SoveliaConnectorExtension
Imports SolbeLia.Security.Licenses
Imports Xunit

Public Class SoveliaExtensionTests
    Implements IDisposable

    Private ReadOnly _server As New SoveliaStandIn()
    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "sovelia-mode-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _registryKey As String = "Software\SolbeLia Tests\" & Guid.NewGuid().ToString("N")

    Public Sub New()
        _server.Users("designer") = "s3cret"
    End Sub

    ''' <summary>
    ''' Starts the application as its host does, loads the extension and activates the mode the
    ''' extension offers for a Sovelia Connector section of the profile.
    ''' </summary>
    Private Function ActivateMode(ByRef extension As SoveliaConnectorExtension) As SoveliaConnectorMode
        Dim host As New TestHost()
        Dim app As New ObveVikTestApplication(host, New RegistrySettings With {.RegistryKeyName = _registryKey})
        host.Application = app
        app.InitializeApplication()
        ' Not initialized: its notice of each mode change goes to the notifications presenter, which
        ' needs PresentationFramework.
        extension = New SoveliaConnectorExtension(app)
        Dim section As New SoveliaConnectorModeSection With {.BaseAddress = _server.Address, .CacheFolder = Path.Combine(_folder, "cache")}
        app.ActivateMode(extension.GetImplementedModes()(GetType(SoveliaConnectorModeSection)), New Object() {section})
        Return DirectCast(app.ActiveMode, SoveliaConnectorMode)
    End Function

    ''' <summary>
    ''' The mode behind its licence check, which refuses with the stand-ins: connected as a licensed
    ''' activation connects it.
    ''' </summary>
    Private Function ConnectedMode() As SoveliaConnectorMode
        Dim extension As SoveliaConnectorExtension = Nothing
        Dim mode = ActivateMode(extension)
        mode.Connect()
        Return mode
    End Function

    Private Shared Sub Execute(command As ICommand)
        Assert.True(command.CanExecute(Nothing))
        command.Execute(Nothing)
    End Sub

    Private Shared Function Field(editor As ItemEditorPresenterBase, name As String) As SoveliaStringFieldPresenter
        Return editor.Baskets.SelectMany(Function(b) b.Children).OfType(Of SoveliaStringFieldPresenter)().Single(Function(f) f.Name = name)
    End Function

    <Fact>
    Public Sub LogIn_CreateItem_SearchItAndUpdateItsBasket()
        Dim mode = ConnectedMode()
        Dim login = Assert.IsType(Of LoginPresenter)(mode.Presenter)
        login.Username = "designer"
        login.Password = "s3cret"
        Execute(login.LoginCommand)

        Dim create = Assert.IsType(Of CreateNewItemPresenter)(mode.Presenter)
        create.SelectedItemType = New TypeTreeItemPresenter(create.ServiceContainer, mode.Connector.CachedSchema.TypeSchema("Drawing"), create.TypeTree.LocalizationData)
        Field(create, "Description").Value = "Bracket"
        Execute(create.CreateCommand)
        Dim stored = _server.Objects.Single()
        Assert.Equal({"Bracket"}, stored.Fields("Description"))

        Execute(create.SearchForExistingItemCommand)
        Dim search = Assert.IsType(Of SearchForExistingItemPresenter)(mode.Presenter)
        search.DocId = stored.Fields("DocID")(0)
        Execute(search.SearchCommand)
        Field(search, "Description").Value = "Bracket, welded"
        Execute(search.UpdateCommand)

        Assert.Equal({"Bracket, welded"}, stored.Fields("Description"))
        Assert.Equal("designer", stored.LockedBy)
        Assert.Equal($"Item {stored.Fields("DocID")(0)} updated.", search.Message)
    End Sub

    <Fact>
    Public Sub LogIn_WrongPassword_StaysAtLogin()
        Dim mode = ConnectedMode()
        Dim login = DirectCast(mode.Presenter, LoginPresenter)
        login.Username = "designer"
        login.Password = "wrong"
        Execute(login.LoginCommand)

        Assert.Same(login, mode.Presenter)
        Assert.Equal("Login to Sovelia failed.", login.Message)
    End Sub

    <Fact>
    Public Sub WithoutValidLicense_ModeShowsTheLicenseErrorOnly()
        Dim extension As SoveliaConnectorExtension = Nothing
        Dim mode = ActivateMode(extension)

        Assert.False(extension.IsLicensed)

        Dim shown = Assert.IsType(Of SoftwareErrorPresenter)(mode.Presenter)
        Assert.IsType(Of LicenseException)(shown.Exception)
        Assert.Null(mode.Connector)
        Assert.Equal(0, _server.LoginPosts)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _server.Dispose()
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(_registryKey, False)
        If Directory.Exists(_folder) Then Directory.Delete(_folder, True)
    End Sub

End Class
