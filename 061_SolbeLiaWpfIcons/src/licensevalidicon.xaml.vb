Partial Public Class LicenseValidIcon

End Class
