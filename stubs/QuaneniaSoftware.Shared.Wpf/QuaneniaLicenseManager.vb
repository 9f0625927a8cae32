' Stands in for QuaneniaSoftware.Products.QuaneniaLicenseManager of the QuaneniaSoftware Shared library for WPF, where a
' program registers its licence for the QuaneniaSoftware controls: it keeps the licensee and key it was given.
Namespace QuaneniaSoftware.Products

    Public NotInheritable Class QuaneniaLicenseManager

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Licensee As String

        Public Shared ReadOnly Property LicenseKey As String

        Public Shared Sub RegisterLicense(licensee As String, licenseKey As String)
            _Licensee = licensee
            _LicenseKey = licenseKey
        End Sub

    End Class

End Namespace
