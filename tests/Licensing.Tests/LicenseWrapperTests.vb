Imports Microsoft.Win32
Imports SolbeLia.Security.Interop
Imports Xunit

''' <summary>
''' 051, the licence gate for non-.NET callers (a VBScript caller does the same through COM:
''' Set w = CreateObject("SolbeLia.Security.Interop.LicenseWrapper"): If Not w.Initialize("...") Then MsgBox w.Message).
''' </summary>
Public Class LicenseWrapperTests

    Private Const Product As String = "LicensingTestsProduct"
    Private Const ProductKey As String = "Software\Garneria Software\" & Product

    <Fact>
    Public Sub InitializeIsRefusedByTheLicenseServer()
        Using dir As New TempLicenseDirectory()
            Try
                Using key = Registry.CurrentUser.CreateSubKey(ProductKey & "\Security")
                    key.SetValue("LicenseFileDirectoryName", dir.Path)
                    key.SetValue("ActivationServerUrl", "http://127.0.0.1:9/")
                End Using
                Dim wrapper As New LicenseWrapper()

                Assert.False(wrapper.Initialize(Product))
                Assert.StartsWith("CheckoutFailedException:", wrapper.Message)
                Assert.False(wrapper.IsLicenseValid)
            Finally
                Registry.CurrentUser.DeleteSubKeyTree(ProductKey, False)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub InitializeWithoutRegistrySettingsFails()
        Dim wrapper As New LicenseWrapper()

        Assert.False(wrapper.Initialize(Product))
        Assert.StartsWith("InvalidRegistrySettingsException:", wrapper.Message)
    End Sub

End Class
