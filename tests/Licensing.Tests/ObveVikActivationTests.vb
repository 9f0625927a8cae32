Imports Microsoft.Win32
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Security
Imports Xunit

''' <summary>
''' 057, ObveVik activation. The QLM path (LicenseActivator, License, QlmProvider,
''' QlmLicenseWrapper) is built on WPF property metadata and doesn't load under Mono; the RLM
''' provider and the serial-number check do.
''' </summary>
Public Class ObveVikActivationTests

    Private Const ObveVikKey As String = "Software\Garneria Software\ObveVik"

    <Fact>
    Public Sub ActivationNeedsTheSolidWorksSerialNumber()
        Assert.Null(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\SolidWorks\Security", "Serial Number", Nothing))

        Assert.Throws(Of LicenseException)(Function() ActivationProvider.Get16CharacterSolidWorksSerial())
    End Sub

    <Fact>
    Public Sub FloatingLicenseRoamIsRefused()
        Using dir As New TempLicenseDirectory()
            Try
                Using key = Registry.CurrentUser.CreateSubKey(ObveVikKey & "\Security")
                    key.SetValue("LicenseFileDirectoryName", dir.Path)
                    key.SetValue("ActivationServerUrl", "http://127.0.0.1:9/")
                End Using
                Dim provider As New RlmProvider()
                Assert.False(provider.IsValid)

                Assert.Throws(Of RoamingFailedException)(Sub() provider.Roam(3))
                Assert.False(provider.IsValid)
                Assert.False(provider.IsRoaming)
                Assert.Equal("Invalid", provider.LicenseType)
            Finally
                Registry.CurrentUser.DeleteSubKeyTree(ObveVikKey, False)
            End Try
        End Using
    End Sub

End Class
