Partial Public Class KeyIcon16x16

End Class
