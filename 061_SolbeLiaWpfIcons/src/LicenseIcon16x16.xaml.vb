' Constructor only loads the paired XAML, so edits belong in the markup.
Public Partial Class LicenseIcon16x16

    Sub New()
        Me.InitializeComponent()
    End Sub
End Class
