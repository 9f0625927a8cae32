' Stand-in for InteractiveStudios.QlmLicenseLib.QlmLicense (Quick License Manager client): holds the product
' definition, the proxy settings and the stored keys it is given; there is no license server behind it, so every
' key validation, activation and release is refused and no computer key is ever issued.
Public Class QlmLicense

    Private Const Refused As String = "<response><error>Refused by the QLM stand-in: no license server.</error></response>"

    Private _activationKey As String = String.Empty
    Private _computerKey As String = String.Empty
    Private _status As ELicenseStatus

    Public Property PublicKey As String
    Public Property CommunicationEncryptionKey As String
    Public Property UseProxyServer As Boolean
    Public Property ProxyUser As String
    Public Property ProxyPassword As String
    Public Property ProxyDomain As String

    Public Function DefineProduct(productId As Integer, productName As String, majorVersion As Integer, minorVersion As Integer, encryptionKey As String, productGuid As String) As Boolean
        Return Not String.IsNullOrEmpty(productName)
    End Function

    Public Function ReadKeysV3(ByRef activationKey As String, ByRef computerKey As String) As Boolean
        activationKey = _activationKey
        computerKey = _computerKey
        Return Not String.IsNullOrEmpty(_activationKey)
    End Function

    Public Sub StoreKeys(activationKey As String, computerKey As String)
        _activationKey = activationKey
        _computerKey = computerKey
    End Sub

    Public Sub DeleteKeys()
        _activationKey = String.Empty
        _computerKey = String.Empty
    End Sub

    Public Function ValidateLicenseEx(computerKey As String, computerId As String) As String
        Return "The license key is not valid (QLM stand-in)."
    End Function

    Public Function GetStatus() As ELicenseStatus
        Return _status
    End Function

    Public Function GetUserData(webServiceUrl As String, activationKey As String, ByRef response As String) As String
        response = Refused
        Return String.Empty
    End Function

    Public Function IsLicenseKeyValid(webServiceUrl As String, activationKey As String, ByRef response As String) As Boolean
        response = Refused
        Return False
    End Function

    Public Sub ActivateLicense(webServiceUrl As String, activationKey As String, computerId As String, computerName As String, qlmVersion As String, userData1 As String, ByRef response As String)
        response = Refused
    End Sub

    Public Sub ReleaseLicense(webServiceUrl As String, activationKey As String, computerId As String, ByRef response As String)
        response = Refused
    End Sub

End Class
