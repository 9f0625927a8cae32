Partial Public Class ContextMenu
End Class
