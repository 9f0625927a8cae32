Partial Public Class DatabaseDataSourceIcon

End Class
