Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Security.RepriseImplementation
Imports Xunit

''' <summary>
''' 105 over the RLM stand-in, which refuses every check-out, activation and roam.
''' </summary>
Public Class RepriseLicenseTests

    Private Shared ReadOnly ServerUri As New Uri("http://127.0.0.1:9/")

    <Fact>
    Public Sub ProductListIsEmptyWithoutLicenses()
        Using dir As New TempLicenseDirectory(), manager As New LicenseManager()
            manager.Initialize(dir.Path, ServerUri)

            Assert.Empty(manager.GetAvailableProducts())
        End Using
    End Sub

    <Fact>
    Public Sub ProductListNeedsAnInitializedManager()
        Using manager As New LicenseManager()
            Assert.Throws(Of InvalidOperationException)(Sub() manager.GetAvailableProducts())
        End Using
    End Sub

    <Fact>
    Public Sub CheckoutAndRoamAreRefusedAndTheLicenseStaysInvalid()
        Using dir As New TempLicenseDirectory(), manager As New LicenseManager()
            manager.Initialize(dir.Path, ServerUri)
            Dim license = manager.GetLicense("ObveVik", New Version(5, 0), 1)

            Assert.Throws(Of CheckoutFailedException)(Sub() license.Checkout())
            Assert.Throws(Of RoamingFailedException)(Sub() license.Roam(3))
            Assert.False(license.IsValid)
        End Using
    End Sub

    <Fact>
    Public Sub FailedHeartbeatInvalidatesTheLicenseAndRequestsActivating()
        Using dir As New TempLicenseDirectory(), manager As New LicenseManager()
            manager.Initialize(dir.Path, ServerUri)
            Dim license = DirectCast(manager.GetLicense("ObveVik", New Version(5, 0), 1), License)
            Dim request As RequestActivatingLicenseEventArgs = Nothing
            AddHandler license.RequestActivating, Sub(sender, e) request = e

            license.Heartbeat(-1)

            Assert.Equal(LicenseType.Invalid, license.LicenseType)
            Assert.NotNull(request)
            Assert.Equal(-1, request.Results.Single().Status)
            Assert.False(String.IsNullOrEmpty(request.Message))
        End Using
    End Sub

End Class
