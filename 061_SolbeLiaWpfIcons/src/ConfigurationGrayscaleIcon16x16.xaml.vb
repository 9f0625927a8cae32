Public Partial Class ConfigurationGrayscaleIcon16x16

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
