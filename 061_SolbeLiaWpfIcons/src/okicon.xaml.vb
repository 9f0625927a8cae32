Partial Public Class OkIcon
End Class
