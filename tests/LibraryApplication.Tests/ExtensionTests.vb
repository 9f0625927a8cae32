Imports Microsoft.Win32
Imports SolbeLia.Library.Application
Imports Xunit

Public Class ExtensionTests

    Private Shared Function Register(isEnabled As Object, kind As RegistryValueKind) As String
        Dim keyName = $"Software\SolbeLiaTests\Extensions{Guid.NewGuid():N}"
        Using key = Registry.CurrentUser.CreateSubKey(keyName & "\sampleextension")
            key.SetValue("IsEnabled", isEnabled, kind)
        End Using
        Return keyName
    End Function

    ''' <summary>
    ''' An extension registered under the application's key with IsEnabled = 1 is loaded from the
    ''' DLL of its name beside the application and created for the application.
    ''' </summary>
    <Fact>
    Public Sub EnabledExtensionIsLoadedForTheApplication()
        Dim keyName = Register(1, RegistryValueKind.DWord)
        Try
            Using app As New TestApplication(New TestSettings(), New TestLicense())
                Dim extensions = New ApplicationExtensionFactory(keyName).CreateExtensions(app).ToList()

                Dim extension = Assert.Single(extensions)
                Assert.Equal("SampleExtension.SampleExtension", extension.GetType().FullName)
                Assert.Same(app, extension.Application)
            End Using
        Finally
            Registry.CurrentUser.DeleteSubKeyTree(keyName)
        End Try
    End Sub

    ''' <summary>
    ''' Only a DWORD 1 enables an extension; the text "1" leaves it out.
    ''' </summary>
    <Fact>
    Public Sub ExtensionEnabledByTextIsNotLoaded()
        Dim keyName = Register("1", RegistryValueKind.String)
        Try
            Using app As New TestApplication(New TestSettings(), New TestLicense())
                Assert.Empty(New ApplicationExtensionFactory(keyName).CreateExtensions(app))
            End Using
        Finally
            Registry.CurrentUser.DeleteSubKeyTree(keyName)
        End Try
    End Sub

End Class
