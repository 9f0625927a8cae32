Public Partial Class SettingsIcon32x32

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
