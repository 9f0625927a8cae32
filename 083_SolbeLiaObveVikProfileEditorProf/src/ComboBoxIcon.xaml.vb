Partial Public Class ComboBoxIcon

End Class
