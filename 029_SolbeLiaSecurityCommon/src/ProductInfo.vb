' Carries an immutable summary of one product's license: its name, total and in-use counts,
' licensed version and optional expiration date, all fixed at construction.
Imports SolbeLia.Interfaces.Security

Public Class ProductInfo
    Implements IProductInfo

    Private ReadOnly _expirationDate As Date?
    Private ReadOnly _licensedVersion As Version
    Private ReadOnly _licensesInUse As Integer
    Private ReadOnly _licenseCount As Integer
    Private ReadOnly _productName As String

    ''' <summary>
    ''' Values are stored as given without checks, so licensesInUse may exceed licenseCount and
    ''' productName may be Nothing.
    ''' </summary>
    Public Sub New(productName As String, licenseCount As Integer, licensesInUse As Integer, licensedVersion As Version, expirationDate As Date?)
        _productName = productName
        _licenseCount = licenseCount
        _licensesInUse = licensesInUse
        _licensedVersion = licensedVersion
        _expirationDate = expirationDate
    End Sub

    ''' <summary>
    ''' Nothing when the constructor received no expiration date.
    ''' </summary>
    Public ReadOnly Property ExpirationDate As Date? Implements IProductInfo.ExpirationDate
        Get
            Return _expirationDate
        End Get
    End Property


    Public ReadOnly Property LicensedVersion As Version Implements IProductInfo.LicensedVersion
        Get
            Return _licensedVersion
        End Get
    End Property

    Public ReadOnly Property LicensesInUse As Integer Implements IProductInfo.LicensesInUse
        Get
            Return _licensesInUse
        End Get
    End Property

    Public ReadOnly Property LicenseCount As Integer Implements IProductInfo.LicenseCount
        Get
            Return _licenseCount
        End Get
    End Property

    Public ReadOnly Property ProductName As String Implements IProductInfo.ProductName
        Get
            Return _productName
        End Get
    End Property
End Class
