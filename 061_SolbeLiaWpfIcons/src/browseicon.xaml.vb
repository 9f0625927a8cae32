Partial Public Class BrowseIcon
End Class
