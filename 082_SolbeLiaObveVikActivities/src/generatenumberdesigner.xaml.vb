Partial Public Class GenerateNumberDesigner

End Class
