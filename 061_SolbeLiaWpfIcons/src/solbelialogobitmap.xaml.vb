Partial Public Class SolbeLiaLogoBitmap
End Class
