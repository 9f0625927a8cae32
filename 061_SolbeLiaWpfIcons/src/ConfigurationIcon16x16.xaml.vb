Public Partial Class ConfigurationIcon16x16

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
