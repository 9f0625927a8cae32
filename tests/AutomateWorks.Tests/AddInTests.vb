Imports System.IO
Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application
Imports ActivationMode = SolbeLia.Library.Application.ActivationMode
Imports Xunit

Public Class AddInTests

    ''' <summary>
    ''' Loading the add-in: the usage session begins, the application starts with its ribbon (home and
    ''' help tabs) and the help menu the CAD host shows, and the add-in's home mode is activated. The
    ''' session is written to the usage folder when it ends.
    ''' </summary>
    <Fact>
    Public Sub AddInStartsInItsHomeModeWithRibbonAndUsageSession()
        Dim application = TestHost.Start(Of AutomateWorksApplication)(ApplicationHostType.AddIn)
        AutomateWorksApplication.InitializeUsageProxy("SolidWorksAddin", New Version(6, 0), "SolidWorks", "30.0.0")

        application.ActivateHomeMode()

        Assert.IsType(Of AutomateWorksHomeMode)(application.ActiveMode)
        Dim tabs = application.Presenter.CommandTabs.Children
        Assert.IsType(Of HomeTab)(tabs(0))
        Assert.IsType(Of HelpTab)(tabs(1))
        Assert.Equal("MainUserInterface.SolidWorksHelpMenu", application.Presenter.HelpMenu.LocalizationPath)
        Assert.Contains(application.Presenter.HelpMenu.Children, Function(item) item.LocalizationPath = MenuItemId.ShowHelp)

        application.TerminateApplication()
        AutomateWorksApplication.TerminateUsageProxy()
        Dim sessions = Directory.GetFiles(TestSetup.UsageFolder, "*.log.xml").Select(AddressOf File.ReadAllText)
        Assert.Contains(sessions, Function(log) log.Contains("SolidWorksAddin") AndAlso log.Contains("30.0.0"))
    End Sub

    ''' <summary>
    ''' The licence server refuses the add-in's licence, so the home screen offers the modes that need
    ''' it (run, link) disabled, while the licence activation and the settings stay open.
    ''' </summary>
    <Fact>
    Public Sub RefusedLicenceKeepsLicensedModesOff()
        Dim licenseFolder = TestSetup.NewFolder()
        Using manager As New SolbeLia.Security.RepriseImplementation.LicenseManager()
            manager.Initialize(licenseFolder, New Uri("http://127.0.0.1:9/"))
            Dim application = TestHost.Start(Of AutomateWorksApplication)(ApplicationHostType.AddIn, manager)
            application.ActivateHomeMode()

            Dim home = DirectCast(application.ActiveMode.Presenter, HomeModePresenter)
            Dim modes = home.AvailableModes.Cast(Of AvailableModePresenter)().ToList()

            Assert.False(application.License.IsValid)
            Assert.All(modes, Sub(m) Assert.Same(application.License, m.License))
            Assert.False(Offered(modes, GetType(RunMode)).ActivateModeCommand.CanExecute(Nothing))
            Assert.False(Offered(modes, GetType(LinkMode)).ActivateModeCommand.CanExecute(Nothing))
            Assert.True(Offered(modes, GetType(ActivationMode)).ActivateModeCommand.CanExecute(Nothing))
            Assert.True(Offered(modes, GetType(AutomateWorksSettingsMode)).ActivateModeCommand.CanExecute(Nothing))
            application.TerminateApplication()
        End Using
    End Sub

    Private Shared Function Offered(modes As List(Of AvailableModePresenter), modeType As Type) As AvailableModePresenter
        Return modes.Single(Function(m) DirectCast(m.ActivateModeCommand, ActivateModeCommandPresenter).ModeDescriptor.ModeType Is modeType)
    End Function

End Class
