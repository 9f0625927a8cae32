Imports SolbeLia.Library.Application
Imports SolbeLia.ObveVik
Imports Xunit

Public Class ModeTests

    Private Shared Function StartAtHome() As SolbeLia.ObveVik.Application
        Dim app = ProfileTests.CreateApplication()
        app.InitializeServices()
        app.ActivateProfile(ProfileTests.DataFile("Sample.cwpx"), False, False)
        app.ActivateMode(New ApplicationModeDescriptor(app, GetType(SolbeLia.ObveVik.HomeMode)))
        Return app
    End Function

    <Fact>
    Public Sub ProfileModes_AreListedAndStayOffWithoutAValidLicence()
        Dim app = StartAtHome()
        Dim section = app.Profile.Root.Modes.FindChildren(Of PropertiesModeSection)().Single()
        Assert.Equal("Properties", section.Name)

        Dim command As New ActivateModeCommand(app, New ApplicationModeDescriptor(app, GetType(PropertiesMode)), app.License, False, section, True)
        Assert.False(app.License.IsValid)
        Assert.False(command.CanExecute)

        app.ActivatePropertiesMode(section, Nothing)
        Dim mode = Assert.IsType(Of PropertiesMode)(app.ActiveMode)
        Assert.Same(section, mode.ModeSection)
    End Sub

    <Fact>
    Public Sub ActivateModeCommand_IsOfferedOnlyInTheHomeMode()
        Dim app = StartAtHome()
        Dim section = app.Profile.Root.Modes.FindChildren(Of PropertiesModeSection)().Single()
        Dim descriptor As New ApplicationModeDescriptor(app, GetType(PropertiesMode))
        Assert.True(New ActivateModeCommand(app, descriptor, app.License, True, section, True).CanExecute)

        app.ActivatePropertiesMode(section, Nothing)
        Assert.False(New ActivateModeCommand(app, descriptor, app.License, True, section, True).CanExecute)
    End Sub

    ' The options screen leaves the message of a failed list synchronization unticked while the settings suppress it.
    <Fact>
    Public Sub OptionsMode_DoesNotShowTheListSynchronizationMessageTheSettingsSuppress()
        Dim app = StartAtHome()
        app.Settings.SuppressListSynchronizationFailedMessage = True
        app.ActivateMode(New ApplicationModeDescriptor(app, GetType(OptionsMode)))
        Assert.False(Assert.IsType(Of OptionsModePresenter)(app.ActiveMode.Presenter).ShowListSynchronizationFailedMessage)
    End Sub

End Class
