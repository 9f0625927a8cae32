' Constructor just runs InitializeComponent, taking all appearance from the matching XAML markup.
Public Partial Class WarningIcon16x16

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
