Partial Public Class LicenseNotValidIcon

End Class
