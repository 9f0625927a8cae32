' Partial class adding no members beyond a constructor that loads its XAML.
Public Partial Class RunConfiguratorIcon16x16

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
