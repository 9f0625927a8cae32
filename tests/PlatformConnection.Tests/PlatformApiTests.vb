Imports System.IO
Imports SolbeLia.Platform.Connection
Imports Xunit

Public Class PlatformApiTests
    Implements IDisposable

    Private Const Context As String = "VPLMProjectLeader.Company Name.Common Space"
    Private ReadOnly _server As New PlatformStandIn()
    Private ReadOnly _api As PlatformApi
    Private ReadOnly _directory As String = Path.Combine(Path.GetTempPath(), "platform-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        _server.Users("designer") = "s3cret"
        _server.Agents("agent1") = "agent-pw"
        _server.SecurityContexts.Add(Context)
        _server.Documents("DRW1") = New PlatformStandIn.StoredFile With {.Id = "F1", .FileName = "Bracket.SLDDRW", .Content = Text.Encoding.UTF8.GetBytes("drawing data")}
        _server.Relate("PRT1", "XCADItem_to", "ITEM1")
        _server.Relate("ITEM1", "v6_cad_document_caddrawing_from", "DRW1")
        _api = New PlatformApi("r1132100", "euw1", "3dexperience.example", _server.Address)
        Directory.CreateDirectory(_directory)
    End Sub

    <Fact>
    Public Async Function PassportLogin_FindsItemAndDrawing_DownloadsIt() As Task
        Dim credentials = New PassportCredentials(Context, "designer", "s3cret")
        Await _api.Login(credentials)

        Dim item = (Await _api.RelNav.GetEngineeringItem("PRT1")).Objects.Single()
        Dim drawing = (Await _api.RelNav.GetDrawings(item.Id)).Objects.Single()
        Dim file = Await _api.Modeler.Documents.DownloadDocument(drawing.Id, _directory)
        Await _api.Logout(credentials)

        Assert.Equal("ITEM1", item.Id)
        Assert.Equal(Path.Combine(_directory, "Bracket.SLDDRW"), file.FullName)
        Assert.Equal("drawing data", System.IO.File.ReadAllText(file.FullName))
        Assert.Equal(0, _server.SessionCount)
    End Function

    <Fact>
    Public Async Function PassportLogin_WrongPassword_IsRefused() As Task
        Dim ex = Await Assert.ThrowsAsync(Of LoginFailedException)(Function() _api.Login(New PassportCredentials(Context, "designer", "wrong")))
        Assert.Contains("status = OK", ex.Message)
        Assert.Equal(0, _server.SessionCount)
    End Function

    <Fact>
    Public Async Function AgentLogin_OtherCollaborativeSpace_IsUnauthorized() As Task
        Await _api.Login(New AgentCredentials("VPLMProjectLeader.Company Name.Other Space", "agent1", "agent-pw"))
        Await Assert.ThrowsAsync(Of SolbeLia.Platform.Connection.UnauthorizedAccessException)(Function() _api.Application.GetCsrfToken())
    End Function

    <Fact>
    Public Async Function Download_ChecksumMismatch_Throws() As Task
        _server.Documents("DRW1").Checksum = "00000000000000000000000000000000"
        Await _api.Login(New AgentCredentials(Context, "agent1", "agent-pw"))
        Await Assert.ThrowsAsync(Of InvalidDataException)(Function() _api.Modeler.Documents.DownloadDocument("DRW1", _directory))
    End Function

    <Fact>
    Public Async Function Download_FileNameOutsideTarget_IsRejected() As Task
        _server.Documents("DRW1").FileName = "../Bracket.SLDDRW"
        Await _api.Login(New AgentCredentials(Context, "agent1", "agent-pw"))
        Await Assert.ThrowsAsync(Of InvalidDataException)(Function() _api.Modeler.Documents.DownloadDocument("DRW1", _directory))
        Assert.False(System.IO.File.Exists(Path.Combine(_directory, "..", "Bracket.SLDDRW")))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _server.Dispose()
        _api.HttpClient.Dispose()
        Directory.Delete(_directory, True)
    End Sub

End Class
