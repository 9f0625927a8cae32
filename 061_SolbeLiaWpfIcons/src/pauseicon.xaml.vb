Partial Public Class PauseIcon
End Class
