Partial Public Class ApplyIcon

End Class
