Partial Public Class CopyModeSettingsUI
    Inherits System.Windows.Controls.UserControl

End Class
