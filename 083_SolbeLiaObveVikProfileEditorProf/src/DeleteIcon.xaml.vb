Partial Public Class DeleteIcon

End Class
