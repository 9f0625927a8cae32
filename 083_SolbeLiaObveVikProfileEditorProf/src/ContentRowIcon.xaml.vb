Partial Public Class ContentRowIcon

End Class
