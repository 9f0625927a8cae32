''' <summary>
''' A vault view that the platform connection editor offers.
''' </summary>
Public Class VaultViewInfo
End Class
