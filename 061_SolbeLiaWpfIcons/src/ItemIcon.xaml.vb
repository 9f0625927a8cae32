Public Partial Class ItemIcon

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
