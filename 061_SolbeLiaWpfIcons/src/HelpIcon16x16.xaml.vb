' Constructor runs InitializeComponent; everything visible is declared in the matching XAML.
Public Partial Class HelpIcon16x16

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
