Imports System.IO
Imports System.Text
Imports Microsoft.Win32
Imports SolbeLia.Library.Settings
Imports SolbeLia.SoveliaConnector
Imports Xunit

Public Class SoveliaConnectorTests
    Implements IDisposable

    Private ReadOnly _server As New SoveliaStandIn()
    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "sovelia-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _registryKey As String = "Software\SolbeLia Tests\" & Guid.NewGuid().ToString("N")
    Private ReadOnly _settings As New SettingResource With {.RegistryKeyName = _registryKey}

    Public Sub New()
        _server.Users("designer") = "s3cret"
    End Sub

    Private Function NewConnector(Optional password As String = "s3cret") As SolbeLia.SoveliaConnector.SoveliaConnector
        Dim connector As New SolbeLia.SoveliaConnector.SoveliaConnector(Path.Combine(_folder, "cache"), _settings, New Uri(_server.Address), "Mode1", "SolidWorks")
        connector.Username = "designer"
        connector.Password = password
        Return connector
    End Function

    <Fact>
    Public Sub LogIn_CreateReadUpdateCheckOutAndUpload_LogOut()
        Dim connector = NewConnector()
        Assert.True(connector.LogIn())
        Dim services = connector.Services

        Dim prepareRequest = SoveliaObjectRequest.CreatePrepareRequest(connector.CachedSchema.TypeSchema("Drawing"))
        Dim prepared = services.PrepareObject(prepareRequest).Result.Result.Objects.Single()
        prepared.GetField("Description").Value = {"Bracket"}
        Assert.Equal(200, services.CreateObject(SoveliaObjectRequest.Create(prepared)).HttpCode)

        Dim item = SoveliaObject.FetchFromServer(New Dictionary(Of String, String) From {{"DocID", prepared.DocId}}, services)
        Assert.Equal("Bracket", item.ToDict()("Description"))
        Assert.True(item.Lock(services))
        item.GetField("Description").Value = {"Bracket, welded"}
        Assert.Equal(200, services.UpdateObject(SoveliaObjectRequest.Create(item)).HttpCode)

        Dim drawing = Path.Combine(_folder, "Bracket.pdf")
        File.WriteAllText(drawing, "drawing data")
        Dim uploaded = services.UploadFile(item.Uid, drawing)
        connector.LogOut()

        Dim stored = _server.Objects.Single()
        Assert.Equal({"Bracket, welded"}, stored.Fields("Description"))
        Assert.Equal("designer", stored.LockedBy)
        Assert.Equal("Bracket.pdf", uploaded.Result.Result.Files.Single().Name)
        Assert.Equal("application/pdf", _server.Files(item.Uid).ContentType)
        Assert.Equal("drawing data", Encoding.UTF8.GetString(_server.Files(item.Uid).Content))
        Assert.Equal(0, _server.SessionCount)
        Using key = Registry.CurrentUser.OpenSubKey(_registryKey & "\SoveliaConnector\Mode1")
            Assert.Equal("designer", key.GetValue("Username"))
            Assert.Equal("", key.GetValue("Password"))
        End Using
    End Sub

    <Fact>
    Public Sub LogIn_WrongPassword_IsRefused()
        Dim connector = NewConnector("wrong")

        Assert.False(connector.LogIn())
        Assert.Null(connector.AuthToken)
        Assert.Equal(401, connector.Services.LoginResponse.HttpCode)
        Assert.Null(connector.CachedSchema)
        Assert.Equal(0, _server.SchemaRequests)
    End Sub

    <Fact>
    Public Sub NextLogIn_ReusesSavedSessionAndCachedSchema()
        Dim first = NewConnector()
        Assert.True(first.LogIn())

        Dim second As New SolbeLia.SoveliaConnector.SoveliaConnector(Path.Combine(_folder, "cache"), _settings, New Uri(_server.Address), "Mode1", "SolidWorks")
        second.ReadSettings()
        Assert.False(second.NeedsLogin)
        Assert.Equal("s3cret", second.Password)
        Assert.True(second.LogIn())

        Assert.Equal(first.AuthToken, second.AuthToken)
        Assert.Equal(1, _server.LoginPosts)
        Assert.Equal(1, _server.SchemaRequests)
        Assert.Equal("English Description", second.CachedResources.ParsedResources.ToDict()("Description"))
    End Sub

    <Fact>
    Public Sub ChangedSchemaCounter_DownloadsSchemaAgain()
        Assert.True(NewConnector().LogIn())
        _server.SchemaCounter = 2

        Dim connector = NewConnector()
        Assert.True(connector.LogIn())

        Assert.Equal(2, _server.SchemaRequests)
        Assert.Equal(2, connector.CachedSchema.ParsedSchema.Counter)
    End Sub

    <Fact>
    Public Sub CheckOut_ItemCheckedOutByAnotherUser_IsRefused()
        Dim other As New SoveliaStandIn.StoredObject With {.LockedBy = "someone"}
        other.Fields("DocID") = {"CW000042"}
        _server.Objects.Add(other)
        Dim connector = NewConnector()
        Assert.True(connector.LogIn())

        Dim item = SoveliaObject.FetchFromServer(New Dictionary(Of String, String) From {{"DocID", "CW000042"}}, connector.Services)

        Assert.False(item.Lock(connector.Services))
        Assert.Equal("someone", other.LockedBy)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _server.Dispose()
        Registry.CurrentUser.DeleteSubKeyTree(_registryKey, False)
        If Directory.Exists(_folder) Then Directory.Delete(_folder, True)
    End Sub

End Class
