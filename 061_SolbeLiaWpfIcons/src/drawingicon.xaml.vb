Partial Public Class DrawingIcon
End Class
