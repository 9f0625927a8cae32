Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Security.Common
Imports Xunit

Public Class LicenseBaseTests

    ''' <summary>
    ''' Test manager: hands out <see cref="TestLicense"/> objects.
    ''' </summary>
    Private Class TestLicenseManager
        Inherits LicenseManagerBase

        Public Overrides Function GetAvailableProducts() As IProductInfo()
            Return New IProductInfo() {}
        End Function

        Protected Overrides Function CreateLicense(productName As String, version As Version, count As Integer) As ILicense
            Return New TestLicense(Me, productName)
        End Function
    End Class

    ''' <summary>
    ''' Test license: a check-out sets the type in <see cref="CheckoutResult"/>, a check-in marks it Invalid.
    ''' </summary>
    Private Class TestLicense
        Inherits LicenseBase

        Public CheckoutResult As LicenseType
        Public CheckoutCalls As Integer

        Public Sub New(manager As LicenseManagerBase, productName As String)
            MyBase.New(manager, productName)
        End Sub

        Protected Overrides Sub DoCheckout(tryRoamingByDefault As Boolean)
            CheckoutCalls += 1
            LicenseType = CheckoutResult
        End Sub

        Public Overrides Sub Checkin()
            LicenseType = LicenseType.Invalid
        End Sub

        Public Overrides Sub Refresh()
        End Sub

        Public Overrides Sub Roam(days As Integer)
        End Sub

        Public Overrides Sub ReturnRoaming(force As Boolean)
        End Sub

        Public Overrides Sub Activate(activationKey As String)
        End Sub

        Public Overrides Sub Release()
        End Sub

        Public Overrides ReadOnly Property ExpirationDate As Date?
            Get
                Return Nothing
            End Get
        End Property
    End Class

    Private Shared Function CheckOut(result As LicenseType) As TestLicense
        Dim manager As New TestLicenseManager()
        Dim license = DirectCast(manager.GetLicense("Product", New Version(1, 0), 1), TestLicense)
        license.CheckoutResult = result
        license.Checkout()
        Return license
    End Function

    <Theory>
    <InlineData(LicenseType.Not_Initialized, False)>
    <InlineData(LicenseType.None, False)>
    <InlineData(LicenseType.Invalid, False)>
    <InlineData(LicenseType.NodeLocked, True)>
    <InlineData(LicenseType.Floating, True)>
    <InlineData(LicenseType.Roaming, True)>
    <InlineData(LicenseType.Local, True)>
    <InlineData(LicenseType.Network, True)>
    <InlineData(LicenseType.Provider, True)>
    Public Sub IsValidFollowsLicenseType(type As LicenseType, expected As Boolean)
        Assert.Equal(expected, CheckOut(type).IsValid)
    End Sub

    <Fact>
    Public Sub CheckoutRetriesAfterFailedCheckout()
        Dim license = CheckOut(LicenseType.Invalid)
        license.CheckoutResult = LicenseType.Network
        license.Checkout()
        Assert.Equal(2, license.CheckoutCalls)
        Assert.True(license.IsValid)
    End Sub

    <Fact>
    Public Sub SecondCheckoutOfValidLicenseFails()
        Dim license = CheckOut(LicenseType.Network)
        Assert.Throws(Of InvalidOperationException)(Sub() license.Checkout())
        Assert.Equal(1, license.CheckoutCalls)
    End Sub

End Class
