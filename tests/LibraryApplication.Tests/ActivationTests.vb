Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports SolbeLia.Security.Licenses
Imports Xunit

Public Class ActivationTests

    Private Shared Function FreePrefix() As String
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = DirectCast(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Return $"http://127.0.0.1:{port}/"
    End Function

    ''' <summary>
    ''' The application builds the activation context from its settings, so the activation server
    ''' address is the setting pointed at the stand-in. The stand-in refuses: activation ends with
    ''' the server's code and message and writes no licence file; release ends with the reply the
    ''' client could not read.
    ''' </summary>
    <Fact>
    Public Sub ActivationServiceRefusalReachesTheCallerAndNoLicenseFileIsWritten()
        Dim directory = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Using service As New ActivationService.RefusingActivationService(FreePrefix())
            service.Start()
            Dim settings As New TestSettings With {
                .ActivationServerUri = New Uri(service.Prefix),
                .LicenseFileDirectoryName = directory,
                .ActivationCode = "ABCD-EFGH"}
            Using app As New TestApplication(settings, New TestLicense())
                Dim controller As New ActivationController(app.ActivationSettings, app.CreateActivationContext("TestApplication"))

                Dim refused = Assert.Throws(Of LicenseActivationFailedException)(Sub() controller.Activate())
                Assert.Equal(ActivationService.RefusingActivationService.RefusalCode, refused.Code)
                Assert.Equal(ActivationService.RefusingActivationService.ActivationRefusal, refused.Message)
                Assert.Equal(service.Prefix & "api/licenses/activate/", refused.Url)
                Assert.False(controller.IsLicenseValid)
                Assert.False(File.Exists(Path.Combine(directory, "License.lic")))

                Dim releaseRefused = Assert.Throws(Of LicenseActivationFailedException)(Sub() controller.Release())
                Assert.Equal(-1, releaseRefused.Code)
                Assert.Contains(ActivationService.RefusingActivationService.ReleaseRefusal, releaseRefused.Message)
            End Using
            Assert.Equal({"/api/token-auth/", "/api/licenses/activate/", "/api/token-auth/", "/api/licenses/release/"}, service.Requests)
        End Using
    End Sub

End Class
