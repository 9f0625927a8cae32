Imports System.IO
Imports ActivationService
Imports SolbeLia.Security.Licenses
Imports SolbeLia.Security.ServiceManager.LicenseController
Imports Xunit

''' <summary>
''' 016, the network licence files in the license manager's licence directory, against the
''' activation service stand-in, which refuses.
''' </summary>
Public Class NetworkLicenseTests

    Public Sub New()
        TestEnvironment.Prepare()
    End Sub

    <Fact>
    Public Sub ActivatingAKeyIsRefusedAndWritesNoLicenseFile()
        Using service As New RefusingActivationService(FreePrefix()), files As New LicenceKeyFiles()
            service.Start()
            Dim presenter As New LicenseFilesPresenter(service.Prefix)
            presenter.Init()
            Dim context = presenter.CreateActivationContext(files.Key, True, 30, 5053, 5055)

            Dim refused = Assert.Throws(Of LicenseActivationFailedException)(Sub() presenter.Activate({context}, False))

            Assert.Equal(RefusingActivationService.ActivationRefusal, refused.Message)
            Assert.False(File.Exists(Path.Combine(files.Directory, files.Key & ".LIC")))
            Assert.False(File.Exists(Path.Combine(context.Workstation.LicenseDirectory, context.Workstation.LicenseFileName)))
            Assert.False(presenter.FilePresenters.ContainsKey(files.Key))
            Assert.True(New LicenseFilePresenter(New FileInfo(files.LicenseFilePath)).HasLockFile)
        End Using
    End Sub

    <Fact>
    Public Sub ReleasingAKeyIsRefusedAndKeepsItsLicenseFile()
        Using service As New RefusingActivationService(FreePrefix()), files As New LicenceKeyFiles()
            service.Start()
            Dim contents = files.WriteLicenseFile(5053, 5055)
            Dim presenter As New LicenseFilesPresenter(service.Prefix)
            presenter.Init()

            Dim refused = Assert.Throws(Of LicensePresenterException)(Sub() presenter.Release(presenter.CreateActivationContext(files.Key, False, 30, 5053, 5055)))

            Assert.Contains(RefusingActivationService.ReleaseRefusal, refused.Message)
            Assert.Equal(contents, File.ReadAllText(files.LicenseFilePath))
            Assert.True(presenter.FilePresenters.ContainsKey(files.Key))
            Assert.Equal({"/api/token-auth/", "/api/licenses/release/"}, service.Requests)
        End Using
    End Sub

    <Fact>
    Public Sub LicenseFileMustStateTheRequestedPorts()
        Using files As New LicenceKeyFiles()
            files.WriteLicenseFile(5053, 5055)
            Dim presenter As New LicenseFilesPresenter("http://127.0.0.1:9/")

            presenter.ValidateLicenseFile(files.LicenseFilePath, 5053, 5055)
            Assert.Throws(Of ApplicationException)(Sub() presenter.ValidateLicenseFile(files.LicenseFilePath, 5053, 5056))
            Assert.Throws(Of ApplicationException)(Sub() presenter.ValidateLicenseFile(files.LicenseFilePath, 27000, 5055))
        End Using
    End Sub

    ''' <summary>
    ''' A negative period stands for the default of 365 days; others are held within 30 to 365.
    ''' </summary>
    <Fact>
    Public Sub ActivationPeriodIsHeldWithin30To365Days()
        SettingsHelper.ActivateForDays = -1
        Assert.Equal(365, SettingsHelper.ActivateForDays)

        SettingsHelper.ActivateForDays = 10
        Assert.Equal(30, SettingsHelper.ActivateForDays)
    End Sub

End Class
