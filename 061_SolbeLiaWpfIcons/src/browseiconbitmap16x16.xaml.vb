Partial Public Class BrowseIconBitmap16x16

End Class
