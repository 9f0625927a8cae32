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
    ''' Activates the mode as the application does for a Sovelia Connector section of the profile.
    ''' </summary>
    Private Function ActivateMode(licensed As Boolean) As SoveliaConnectorMode
        Dim app As New ObveVikTestApplication(New RegistrySettings With {.RegistryKeyName = _registryKey}, New TestLicense With {.IsValid = licensed})
        Dim section As New SoveliaConnectorModeSection With {.BaseAddress = _server.Address, .CacheFolder = Path.Combine(_folder, "cache")}
        Dim mode As New SoveliaConnectorMode(app)
        mode.Activate(New Object() {section})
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
    Public Sub Extension_OffersTheSoveliaModeForItsProfileSection()
        Dim app As New ObveVikTestApplication(New RegistrySettings With {.RegistryKeyName = _registryKey}, New TestLicense With {.IsValid = True})
        Dim extension As New SoveliaConnectorExtension(app)

        Dim descriptor = extension.GetImplementedModes()(GetType(SoveliaConnectorModeSection))

        Assert.Same(GetType(SoveliaConnectorMode), descriptor.ModeType)
        Assert.True(extension.IsLicensed)
    End Sub

    <Fact>
    Public Sub LogIn_CreateItem_SearchItAndUpdateItsBasket()
        Dim mode = ActivateMode(True)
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
        Dim mode = ActivateMode(True)
        Dim login = DirectCast(mode.Presenter, LoginPresenter)
        login.Username = "designer"
        login.Password = "wrong"
        Execute(login.LoginCommand)

        Assert.Same(login, mode.Presenter)
        Assert.Equal("Login to Sovelia failed.", login.Message)
    End Sub

    <Fact>
    Public Sub WithoutValidLicense_ModeShowsTheLicenseErrorOnly()
        Dim mode = ActivateMode(False)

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
