' Partial class; InitializeComponent in the constructor loads the declared XAML content.
Public Partial Class LaunchIcon16x16

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
