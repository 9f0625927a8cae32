Partial Public Class ComponentProcessorIcon

End Class
