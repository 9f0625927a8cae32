Partial Public Class DataTableIcon

End Class
