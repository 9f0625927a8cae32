Partial Public Class EditIcon
End Class
