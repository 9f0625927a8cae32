Imports SolbeLia.Interfaces.Security

''' <summary>
''' The licence manager the add-in offers the application, which checks its licence out from it when it starts
''' (ApplicationBase.CreateLicense); set up from the application's security settings.
''' </summary>
Partial Public Class SwAddin

    Private _licenseManager As SolbeLia.Security.RepriseImplementation.LicenseManager

    Private Function GetLicenseManager() As ILicenseManager
        If _licenseManager Is Nothing Then
            _licenseManager = New SolbeLia.Security.RepriseImplementation.LicenseManager()
            Dim settings = Application.Settings
            If settings IsNot Nothing Then _licenseManager.Initialize(settings.LicenseFileDirectoryName, settings.ActivationServerUri)
        End If
        Return _licenseManager
    End Function

    Private Sub TerminateLicenseManager()
        If _licenseManager IsNot Nothing Then
            _licenseManager.Dispose()
            _licenseManager = Nothing
        End If
    End Sub

End Class
