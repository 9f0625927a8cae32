Partial Public Class CopyModeIcon
End Class
