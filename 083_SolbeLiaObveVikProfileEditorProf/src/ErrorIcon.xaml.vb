Partial Public Class ErrorIcon

End Class
