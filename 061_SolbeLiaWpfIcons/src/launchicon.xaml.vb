Partial Public Class LaunchIcon

End Class
