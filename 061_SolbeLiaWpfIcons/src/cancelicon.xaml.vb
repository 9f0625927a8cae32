Partial Public Class CancelIcon
End Class
