Partial Public Class EditConfiguratorIcon

End Class
