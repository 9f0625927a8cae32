Partial Public Class GearIcon
End Class
