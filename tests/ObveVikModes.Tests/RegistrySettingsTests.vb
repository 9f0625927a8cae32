Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik
Imports Xunit

Public Class RegistrySettingsTests

    Private Const KeyName As String = "Software\SolbeLia Tests\ObveVikModes"

    <Fact>
    Public Sub Save_WritesTheSettingsThatAnotherInstanceReadsBackFromTheRegistry()
        Dim settings As New RegistrySettings With {.RegistryKeyName = KeyName}
        settings.LicenseManagerPort = 27000
        settings.ActivationCodeFor("ObveVik") = "ABC-123"
        settings.LicenseSourceFor("Copy") = LicenseSource.LicenseManager
        DirectCast(settings, IApplicationSettings).Save()

        Dim readBack As New RegistrySettings With {.RegistryKeyName = KeyName}
        readBack.ReadFromRegistry()

        Assert.Equal(27000, readBack.LicenseManagerPort)
        Assert.Equal("ABC-123", readBack.ActivationCode)
        Assert.Equal(LicenseSource.LicenseManager, readBack.LicenseSourceFor("Copy"))
        Assert.Equal(LicenseSource.DigitalRightsManagement, readBack.LicenseSourceFor("OBVEVIK"))
    End Sub

    <Fact>
    Public Sub LicenseManagerPort_Is5053WhenUnsetAndZeroWhenUnreadable()
        Dim settings As New RegistrySettings

        Assert.Equal(5053, settings.LicenseManagerPort)
        settings.Sections("Security").Settings("LicenseManagerPort").Value = "abc"
        Assert.Equal(0, settings.LicenseManagerPort)
    End Sub

End Class
