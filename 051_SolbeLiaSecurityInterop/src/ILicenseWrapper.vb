''' <summary>
''' Declares a licensing contract: Initialize with a product name reports success, the read-only
''' properties expose validity, versions and a failure message, and Terminate releases the license.
''' </summary>
Public Interface ILicenseWrapper

#Region " Methods "

    Function Initialize(productName As String) As Boolean

#End Region

#Region " Properties "

    ReadOnly Property Message As String

    ReadOnly Property IsLicenseValid As Boolean

    ReadOnly Property InstalledVersion As String

    ReadOnly Property LicensedVersion As String

#End Region

#Region " Methods "

    Sub Terminate()

#End Region

End Interface
