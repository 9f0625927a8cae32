Public Partial Class DrawingIcon16x16

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
