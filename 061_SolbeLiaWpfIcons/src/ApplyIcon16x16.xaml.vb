Public Partial Class ApplyIcon16x16

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
