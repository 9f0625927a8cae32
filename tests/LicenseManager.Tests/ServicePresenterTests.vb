Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports ActivationService
Imports SolbeLia.Security.Licenses
Imports SolbeLia.Security.LicenseManager
Imports SolbeLia.Security.ServiceManager.LicenseController
Imports Xunit

' The tests share the licence directory, the registry and the stand-ins' ports: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The Network License Manager's presenter (046) as its windows and its -start use it, against
''' the activation service stand-in, which refuses, and the RLM stand-in. The windows themselves
''' and the Application that reads -start/-stop are WPF and do not run here.
''' </summary>
Public Class ServicePresenterTests
    Implements IDisposable

    Private ReadOnly _service As New RefusingActivationService(FreePrefix())
    Private ReadOnly _key As String = "TEST" & Guid.NewGuid().ToString("N").ToUpperInvariant()
    Private ReadOnly _presenter As ServicePresenter

    Public Sub New()
        ' The settings live under HKEY_LOCAL_MACHINE, which Mono keeps in MONO_REGISTRY_PATH.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "registry"))
        _service.Start()
        SettingsHelper.ActivationServerUrl = _service.Prefix
        _presenter = New ServicePresenter()
    End Sub

    Private Shared Function FreePrefix() As String
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = DirectCast(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Return $"http://127.0.0.1:{port}/"
    End Function

    Private Function LicenseFilePath() As String
        Return Path.Combine(_presenter.LicenseFileDirectoryName, _key & ".lic")
    End Function

    <Fact>
    Public Sub ActivatingAKeyIsRefusedAndAddsNoRow()
        Dim refused = Assert.Throws(Of LicenseActivationFailedException)(Sub() _presenter.ActivateLicenseKey(_key, 5053, 5055))

        Assert.Equal(RefusingActivationService.ActivationRefusal, refused.Message)
        Assert.DoesNotContain(_presenter.LicenseFileWrappers, Function(row) row.Key = _key)
        Assert.Empty(Directory.GetFiles(_presenter.LicenseFileDirectoryName, _key & ".LIC"))
    End Sub

    <Fact>
    Public Sub ReleasingAKeyIsRefusedAndKeepsItsRow()
        File.WriteAllText(LicenseFilePath(), "HOST localhost 0011aabbccdd 5053" & vbLf & "ISV garneria port=5055" & vbLf)
        Using presenter As New ServicePresenter()
            Assert.Contains(presenter.LicenseFileWrappers, Function(row) row.Key = _key)

            Dim refused = Assert.Throws(Of LicensePresenterException)(Sub() presenter.ReleaseLicenseKey(_key))

            Assert.Contains(RefusingActivationService.ReleaseRefusal, refused.Message)
            Assert.Contains(presenter.LicenseFileWrappers, Function(row) row.Key = _key)
            Assert.True(File.Exists(LicenseFilePath()))
        End Using
    End Sub

    <Fact>
    Public Sub AboutShowsTheHostIdOfThisMachine()
        Assert.Equal(File.ReadAllText("/etc/machine-id").Trim(), _presenter.HostId)
    End Sub

    ''' <summary>
    ''' -start: the licence server's options file times idle licences out after an hour; one
    ''' that is there already is kept as it is.
    ''' </summary>
    <Fact>
    Public Sub StartingTheServerWritesTheOptionsFileOnce()
        Dim optionsFile = Path.Combine(_presenter.LicenseFileDirectoryName, "garneria.opt")
        Dim before = If(File.Exists(optionsFile), File.ReadAllText(optionsFile), Nothing)
        Try
            File.Delete(optionsFile)
            _presenter.StartRLMService(True)
            Assert.Equal("TIMEOUTALL 3600", File.ReadAllText(optionsFile).Trim())

            File.WriteAllText(optionsFile, "TIMEOUTALL 7200")
            _presenter.StartRLMService(True)
            Assert.Equal("TIMEOUTALL 7200", File.ReadAllText(optionsFile))
        Finally
            File.Delete(optionsFile)
            If before IsNot Nothing Then File.WriteAllText(optionsFile, before)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _presenter.Dispose()
        _service.Dispose()
        For Each keyFile In Directory.GetFiles(_presenter.LicenseFileDirectoryName, _key & ".*")
            File.Delete(keyFile)
        Next
    End Sub

End Class
