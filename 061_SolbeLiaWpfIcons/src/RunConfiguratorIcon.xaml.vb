' Constructor calls InitializeComponent to build elements declared in the matching XAML markup.
Public Partial Class RunConfiguratorIcon

    Sub New()
        Me.InitializeComponent()
    End Sub

End Class
