' Constructor calls InitializeComponent, so all content comes from the companion XAML markup.
Public Partial Class ErrorIcon16x16

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
