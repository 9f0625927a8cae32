Partial Public Class SettingsIcon16x16

End Class
