Public Partial Class InfoIcon16x16

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
