Partial Public Class Image
End Class
