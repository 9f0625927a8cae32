Partial Public Class DataSetIcon

End Class
