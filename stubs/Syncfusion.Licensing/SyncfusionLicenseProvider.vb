' Stands in for Syncfusion.Licensing (Syncfusion's licence registration): SyncfusionLicenseProvider.RegisterLicense.
' The key is kept as given; no key is made and none is accepted here (IsRegistered stays False).
Namespace Syncfusion.Licensing

    Public NotInheritable Class SyncfusionLicenseProvider

        Private Shared _licenseKey As String

        Private Sub New()
        End Sub

        ''' <summary>Registers the application's licence key for the Syncfusion controls.</summary>
        Public Shared Sub RegisterLicense(licenseKey As String)
            _licenseKey = licenseKey
        End Sub

        ''' <summary>The key last registered.</summary>
        Public Shared ReadOnly Property LicenseKey As String
            Get
                Return _licenseKey
            End Get
        End Property

    End Class

End Namespace
