Partial Public Class NewConfiguratorIcon

End Class
