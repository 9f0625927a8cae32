Imports System.IO
Imports System.Net
Imports System.Reflection
Imports ActivationService
Imports SolbeLia.Security.RefreshService
Imports SolbeLia.Security.ServiceManager.LicenseController
Imports Xunit

''' <summary>
''' 054, one tick of the refresh service's timer once the refresh interval has passed. Under Mono
''' no Windows service can be looked up, so the test plays the service control's part and reports
''' the Network License Manager as running under the name the license manager gives it.
''' </summary>
Public Class RefreshServiceTests

    Public Sub New()
        TestEnvironment.Prepare()
    End Sub

    Private Class RefreshServiceUnderTest
        Inherits RefreshService

        Protected Overrides Function IsServiceRunning(name As String) As Boolean
            Return name = "GarneRia Software Network License Manager"
        End Function

        ''' <summary>
        ''' Starts the service, lets the refresh interval pass, ticks the timer once and stops.
        ''' </summary>
        Public Sub RefreshOnce()
            OnStart(New String() {})
            GetType(RefreshService).GetField("_lastSuccessTimeStamp", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(Me, Date.Now.AddYears(-2))
            GetType(RefreshService).GetMethod("_timer_Elapsed", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Me, {Nothing, Nothing})
            OnStop()
        End Sub
    End Class

    ''' <summary>
    ''' The RLM server's web administration: answers the one request the refresh makes.
    ''' </summary>
    Private NotInheritable Class RlmWebAdministration
        Implements IDisposable

        Private ReadOnly _listener As New HttpListener()
        Public ReadOnly Url As String = FreePrefix()
        Public ReadOnly Requests As New List(Of String)

        Public Sub New()
            _listener.Prefixes.Add(Url)
            _listener.Start()
            _listener.BeginGetContext(AddressOf Answer, Nothing)
        End Sub

        Private Sub Answer(result As IAsyncResult)
            Try
                Dim context = _listener.EndGetContext(result)
                SyncLock Requests
                    Requests.Add(context.Request.Url.AbsolutePath)
                End SyncLock
                context.Response.Close()
            Catch ex As Exception
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _listener.Close()
        End Sub
    End Class

    <Fact>
    Public Sub RefreshOnTheTimerIsRefusedAndLocksTheLicenseFile()
        Using service As New RefusingActivationService(FreePrefix()), files As New LicenceKeyFiles(), refresher As New RefreshServiceUnderTest()
            service.Start()
            SettingsHelper.ActivationServerUrl = service.Prefix
            Dim contents = files.WriteLicenseFile(5053, 5055)

            refresher.RefreshOnce()

            Assert.Equal({"/api/token-auth/", "/api/licenses/activate/"}, service.Requests)
            Assert.Equal(contents, File.ReadAllText(files.LicenseFilePath))
            Dim license As New LicenseFilePresenter(New FileInfo(files.LicenseFilePath))
            Assert.Equal(RefusingActivationService.ActivationRefusal, File.ReadAllText(license.LockFilePath))
        End Using
    End Sub

    <Fact>
    Public Sub LockedLicenseFileIsSkippedAndTheServerRereadsItsFiles()
        Using service As New RefusingActivationService(FreePrefix()), files As New LicenceKeyFiles(), administration As New RlmWebAdministration(), refresher As New RefreshServiceUnderTest()
            service.Start()
            SettingsHelper.ActivationServerUrl = service.Prefix
            SolbeLia.Security.ServiceManager.LicenseController.My.MySettings.Default("ServerAdministrationUrl") = administration.Url
            files.WriteLicenseFile(5053, 5055)
            Call New LicenseFilePresenter(New FileInfo(files.LicenseFilePath)).CreateLockFile("Refused earlier.")

            refresher.RefreshOnce()

            Assert.Empty(service.Requests)
            Assert.Equal({"/goform/rlmreread_process/"}, administration.Requests)
        End Using
    End Sub

End Class
